' Turns a format label string into an integer format code with one Select Case over fixed label
' strings, returning 0 when the label matches none of them.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Data.OleDb
Imports JK_XML2OPT_PZ.Subiekt_GT_GNExport
Imports JK_Bibliotekax_4
Imports System.Xml.Serialization
Imports JK_XML2OPT_PZ.JK_Class1

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta


#Region "Przeksztłtenie na nr z nazwy"
    ''' <summary>
    ''' Maps a format label to its number. Numbers run 0 to 58 without gaps, one per label.
    ''' </summary>
    Private Function Oddaj_Numer_Formatu(ByVal pom As String) As Integer
        ' Starts at 0 and keeps that value when no Case matches, so an unknown label, an empty
        ' string or Nothing all give the same result as the first label.
        Dim zwrot As Integer = 0


        ' Each Case compares the whole string for equality, so the caller must pass the label text
        ' exactly as listed; a trailing space or a different spelling falls through to the default
        ' of 0.
        Select Case pom
            ' Code 0 comes from this label or from any input that matches no Case, and the caller
            ' cannot tell those two results apart.
            Case "ABC DATA S.A. (np. INVOICE_RF91000.xml)"
                zwrot = 0
            Case "Max Computers Sp. z o.o. (np. eMV_171012_0017.xml)"
                zwrot = 1
            Case "Komputronik S.A. (np. FV-321000_2017_10_10100.txt)"
                zwrot = 2
            ' A match needs every character of this label as written, the repeated "np." included.
            Case "'MATRIX.PL SA HANDEL © 2001' HANDEL v3.22 (np. np. FV-321000_2017_10_10100.txt)"
                zwrot = 3
            Case "AB SPÓŁKA AKCYJNA (np. I1720841.xml)"
                zwrot = 4
            Case "Incom Group S.A. (np. IGSP_166400.xml)"
                zwrot = 5
            Case "LIS-POL Ewa Nowicka (np. D_FA_17_0811.xml)"
                zwrot = 6
            Case "PATIO DYSTRYBUCJA SP. Z O.O. (np. FA_5975_L_17.xml)"
                zwrot = 7
            ' Several labels, at codes 7, 8, 19 and 20, give the same example file name but still
            ' map to different codes because the text before the bracket differs.
            Case "MILAN Polska Sp. z o.o. (np. FA_5975_L_17.xml)"
                zwrot = 8
            Case "Action S.A. (np. Faktura_FA_ZA-17_00324263_2017-11-21.csv)"
                zwrot = 9
            Case "XML 1 (np. HAGER_invoice_DEMO.XML)"
                zwrot = 10
            Case "VILMORIN GARDEN Sp. z o.o. (np. 01526A18.xml)"
                zwrot = 11
            Case "CENTRUM OGRODNICZE OSTASZEWO SP.Z.O.O (np. GJT_F.000876.18_20180122_1.xml)"
                zwrot = 12
            Case "XML 2 (np. 35660302.xml)"
                zwrot = 13
            Case "AGCO Parts Division (np. T0134836.xml)"
                zwrot = 14
            Case "Pentel (np. 20190124_122006_5900001442302_INVOIC_FV11809608.xml)"
                zwrot = 15
            ' Two labels start with "CDC" and differ only in the bracketed example, so this one
            ' gives 16 and the one with the .xml example gives 21.
            Case "CDC (np. FV.txt)"
                zwrot = 16
            Case "ZIBI (np. zibi.csv)"
                zwrot = 17
            Case "RAYAN (np. FS_671_03_2019.xml)"
                zwrot = 18
            Case "Rystor (np. FA_5975_L_17.xml)"
                zwrot = 19
            Case "W.P.C. (np. FA_5975_L_17.xml)"
                zwrot = 20
            Case "CDC (np. FV1904-00123.xml)"
                zwrot = 21
            Case "Biurfol (np. Faktura_FS2019_2_H2_5.xml)"
                zwrot = 22
            Case "Sarantis (np. fk_2310751961.xml)"
                zwrot = 23
            Case "KLEKS (np. WZ-16.xml)"
                zwrot = 24
            Case "SEWERA (np. SEWERA 071819130709.csv)"
                zwrot = 25
            Case "Intercars (np.Order_2966 - 1.xml)"
                zwrot = 26
            ' From here on most labels are bare names with no bracketed example; for instance,
            ' "Colop" gives 31.
            Case "Vaupe"
                zwrot = 27
            Case "Herlitz"
                zwrot = 28
            Case "Emerson"
                zwrot = 29
            Case "Also"
                zwrot = 30
            Case "Colop"
                zwrot = 31
            Case "Kamsoft_XML"
                zwrot = 32
            Case "Kamsoft_KT0"
                zwrot = 33
            Case "Eurocash_TXT"
                zwrot = 34
            Case "Polcan (xml)"
                zwrot = 35
            Case "PGP (xml)"
                zwrot = 36
            Case "Optima (xml)"
                zwrot = 37
            Case "Rejs Sp. z o.o. (csv)"
                zwrot = 38
            Case "ZIAJA (xml)"
                zwrot = 39
            Case "Subiekt EPP"
                zwrot = 40
            Case "TOPTEL"
                zwrot = 41
            Case "E-Smart Digital Media S.A."
                zwrot = 42
            Case "Press Glass sp. z o.o."
                zwrot = 43
            Case "Yawal S.A."
                zwrot = 44
            Case "TRYUMF sp. z o. o."
                zwrot = 45
            Case "BERTUS"
                zwrot = 46
            Case "Peppol_eu"
                zwrot = 47
            Case "SBS Sp. z o.o."
                zwrot = 48
            Case "Decco S.A."
                zwrot = 49
            Case "Faktura_XML_AR (np. ARInvoices1000.xml)"
                zwrot = 50
            Case "JPK_FA_v4"
                zwrot = 51
            Case "TelForceOne"
                zwrot = 52
            Case "wFirma (np. zamowienie30271-2024.csv)"
                zwrot = 53
            Case "DIFOX (np. 74994405.csv)"
                zwrot = 54
            Case "Beck+Heun"
                zwrot = 55
            Case "TEKNOMET_Sprzedaz_xls"
                zwrot = 56
            Case "TEKNOMET_Zakup_xls"
                zwrot = 57
            ' The last code is 58, so any caller sizing a table by these codes needs 59 entries.
            Case "ZIBI_nowy"
                zwrot = 58
        End Select

        ' The function returns exactly one code per call and has no side effects, so callers may
        ' call it repeatedly for the same label.
        Return zwrot
    End Function
#End Region

End Class
