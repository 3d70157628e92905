' Loads a document file chosen by the user and turns it into one or more _Dokument objects shown
' on the form. The entry picked in ComboBox_TypPliku sets the dialog filter and the text encoding.
' It also decides whether the file is read whole as text or handed over by path to a spreadsheet
' handler. Each format's handler fills the shared JK_Dokumenty list or JK_Dokument. Afterwards the
' documents get their symbol, kind and type from JK_Rejestry, the navigation buttons are set from
' the document count, and the first document goes to Dekodowanie_Dokumentu for display.
Imports System.Text
Imports ADODB
Imports System.IO
Imports System.Text.RegularExpressions
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports System.Xml
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Tekstowe
Partial Public Class Form1
    Inherits Form_Pusta

#Region "------------------------------ Wczytaj_PLIK ------------------------------"

    ''' <summary>
    ''' Runs the whole import in three stages: choose the format and file, parse it, then set up the
    ''' form for the result. A failure in the parse stage is reported in a message box, but the
    ''' display stage still runs afterwards.
    ''' </summary>
    Private Sub Wczytaj_PLIK()

        ' The button text is reset from the registry symbol so it no longer shows the position
        ' count of a previously loaded document.
        Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
        ' Saving, comparing and bulk saving stay disabled while a new file loads; this method does
        ' not enable them again itself.
        Button_Zapisz.Enabled = False
        Button_Porownaj_z_ZD.Enabled = False
        Button_ZapiszDokumeny.Enabled = False

        ' UTF-8 stays the default for every format not listed below.
        Dim kodowanie As Encoding = Encoding.UTF8

        ' The XML filter and wildcard are the defaults, kept by any format the Select below does
        ' not change.
        Dim FileFilter As String = "Plik XML|*.xml"
        Dim Filename As String = "*.xml"

        ' "inne" means the file is read into a string here; "XLS" means the handler gets only the
        ' file path and reads the workbook itself.
        Dim dekoder As String = "inne"
        Select Case ComboBox_TypPliku.Text

            Case "Kamsoft_KT0"
                FileFilter = "Plik KT0|*.KT0"
                Filename = "*.KT0"
                ' Windows-1250 is the Central European code page, so Polish letters in these files
                ' decode correctly.
                kodowanie = Encoding.GetEncoding("Windows-1250")
            Case "Eurocash_TXT", "Komputronik S.A. (np. FV-321000_2017_10_10100.txt)", "'MATRIX.PL SA HANDEL © 2001' HANDEL v3.22 (np. np. FV-321000_2017_10_10100.txt)", "CDC (np. FV.txt)"
                FileFilter = "Plik TXT|*.txt"
                Filename = "*.txt"
                kodowanie = Encoding.GetEncoding("Windows-1250")

            Case "Action S.A. (np. Faktura_FA_ZA-17_00324263_2017-11-21.csv)", "ZIBI (np. zibi.csv)", "TOPTEL", "ZIBI_nowy", "SEWERA (np. SEWERA 071819130709.csv)", "wFirma (np. zamowienie30271-2024.csv)", "DIFOX (np. 74994405.csv)"
                FileFilter = "Plik CSV|*.csv"
                Filename = "*.csv"
                kodowanie = Encoding.GetEncoding("Windows-1250")

            Case "Rejs Sp. z o.o. (csv)"

                FileFilter = "Plik CSV|*.csv"
                Filename = "*.csv"
                ' In .NET, "Unicode" is UTF-16 little-endian, unlike the single-byte code page
                ' used by the other CSV formats.
                kodowanie = Encoding.GetEncoding("Unicode")

            Case "Subiekt EPP"

                FileFilter = "Plik EPP|*.epp"
                Filename = "*.epp"
                kodowanie = Encoding.GetEncoding("Windows-1250")

            ' These formats keep the XML filter and change only the encoding.
            Case "Press Glass sp. z o.o.", "BERTUS", "SBS Sp. z o.o.", "TelForceOne"

                kodowanie = Encoding.GetEncoding("Windows-1250")

            Case "Beck+Heun", "TEKNOMET_Sprzedaz_xls", "TEKNOMET_Zakup_xls"

                ' Both workbook extensions are offered, but the initial wildcard is *.xls.
                FileFilter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
                Filename = "*.xls"
                dekoder = "XLS"

        End Select

        ' The dialog result is not read; cancellation is detected below by checking whether
        ' FileName still holds the wildcard.
        OpenFileDialog1.Filter = FileFilter
        OpenFileDialog1.FileName = Filename
        OpenFileDialog1.ShowDialog()
        '--- 
        Me.Refresh()

        ' Cancelling leaves FileName at the wildcard set above, for example "*.xml", so nothing is
        ' loaded and the form stays as it was.
        If OpenFileDialog1.FileName <> Filename Then

            ' The progress indicator stays visible until one of the catch blocks or the final hide
            ' below closes it.
            module_jk_progres.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

            If dekoder = "inne" Then

                '--- deklaracje 
                Dim Zawartość As String
                ' The reader is closed right after ReadToEnd, so the whole file is held in memory
                ' as one string.
                Dim Strumien_Wejsciowy As StreamReader


                '-----------------------------------------------------------------------------
                Zawartość = ""
                ' Any exception while reading, or inside a format handler, ends up in the Catch
                ' below, which shows a message and resets the button.
                Try

                    ' A fresh list and document are made before parsing, so nothing from an
                    ' earlier import carries over.
                    JK_Dokumenty = New System.Collections.Generic.List(Of _Dokument)
                    JK_Dokument = New _Dokument
                    ' The encoding chosen by the format Select above is applied here; a wrong
                    ' choice garbles accented characters instead of failing.
                    Strumien_Wejsciowy = New StreamReader(OpenFileDialog1.FileName, kodowanie)
                    Zawartość = Strumien_Wejsciowy.ReadToEnd
                    ' The "&amp;" entity is turned into a space before any handler parses the
                    ' text.
                    Zawartość = Zawartość.Replace("&amp;", " ")
                    Strumien_Wejsciowy.Close()
                    '---
                    JK_Dokument.Naglowek.DDf_Symbol = JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString
                    ' CInt throws if the registry value is not a number, and that throw is caught
                    ' as a file reading error.
                    JK_Dokument.Naglowek.RodzajDokumentu = CInt(JK_Rejestry.Rejestr_Odczytaj("Rodzaj dokumentu", False).ToString)
                    JK_Dokument.Naglowek.TypDokumentu = CInt(JK_Rejestry.Rejestr_Odczytaj("Typ dokumentu", False).ToString)

                    ' Each handler gets the file text, and two of them also get the file name
                    ' without its path. Any entry not listed falls to Case Else.
                    Select Case ComboBox_TypPliku.Text

                        Case "AGCO Parts Division (np. T0134836.xml)"
                            AGCO_Parts_Division(Zawartość, False)
                        Case "XML 1 (np. HAGER_invoice_DEMO.XML)"
                            ImportXmlFormat1(Zawartość, False)
                        Case "XML 2 (np. 35660302.xml)"
                            ImportXmlFormat2(Zawartość, False)
                        Case "Action S.A. (np. Faktura_FA_ZA-17_00324263_2017-11-21.csv)"
                            Action(Zawartość, False)
                        Case "ABC DATA S.A. (np. INVOICE_RF91000.xml)"
                            ABC_DATA_SA(Zawartość, False)
                        Case "Max Computers Sp. z o.o. (np. eMV_171012_0017.xml)"
                            Max_Computers(Zawartość, False)
                        Case "Komputronik S.A. (np. FV-321000_2017_10_10100.txt)", "'MATRIX.PL SA HANDEL © 2001' HANDEL v3.22 (np. np. FV-321000_2017_10_10100.txt)"
                            MATRIX_PL_SA_HANDEL_2001_HANDEL_v3_22(Zawartość, False)
                        Case "AB SPÓŁKA AKCYJNA (np. I1720841.xml)"
                            AB_SPOLKA_AKCYJNA(Zawartość, False)
                        Case "Incom Group S.A. (np. IGSP_166400.xml)"
                            Incom_Group_S_A(Zawartość, False)
                        Case "LIS-POL Ewa Nowicka (np. D_FA_17_0811.xml)"
                            DAN_MARK_Joanna_Danys(Zawartość, False)
                        Case "Biurfol (np. Faktura_FS2019_2_H2_5.xml)", "Sarantis (np. fk_2310751961.xml)", "CDC (np. FV1904-00123.xml)", "PATIO DYSTRYBUCJA SP. Z O.O. (np. FA_5975_L_17.xml)", "MILAN Polska Sp. z o.o. (np. FA_5975_L_17.xml)", "Rystor (np. FA_5975_L_17.xml)", "W.P.C. (np. FA_5975_L_17.xml)"
                            PATIO_DYSTRYBUCJA_SP_ZOO(Zawartość, False)
                        Case "VILMORIN GARDEN Sp. z o.o. (np. 01526A18.xml)"
                            VILMORIN_GARDEN_SP_ZOO(Zawartość, False)
                        Case "CENTRUM OGRODNICZE OSTASZEWO SP.Z.O.O (np. GJT_F.000876.18_20180122_1.xml)"
                            CENTRUM_OGRODNICZE_OSTASZEWO_SP_ZOO(Zawartość, False)
                        Case "Pentel (np. 20190124_122006_5900001442302_INVOIC_FV11809608.xml)"
                            Pentel(Zawartość, False)
                        Case "CDC (np. FV.txt)"
                            CDC_TXT(Zawartość, False)
                        Case "ZIBI (np. zibi.csv)"
                            ZIBI(Zawartość, False)
                        Case "ZIBI_nowy"
                            ZIBI_nowy(Zawartość, False)
                        Case "RAYAN (np. FS_671_03_2019.xml)"
                            RAYAN(Zawartość, False)
                        Case "KLEKS (np. WZ-16.xml)"
                            KLEKS(Zawartość, False)
                        Case "SEWERA (np. SEWERA 071819130709.csv)"
                            SEWERA(Zawartość, False)
                        Case "Intercars (np.Order_2966 - 1.xml)"
                            Intercars(Zawartość, False)
                        Case "Vaupe"
                            Vaupe(Zawartość, False)
                        Case "Herlitz"
                            Herlitz(Zawartość, False)
                        Case "Emerson"
                            Emerson(Zawartość, False)
                        Case "Also"
                            Also(Zawartość, False)
                        Case "Colop"
                            Colop(Zawartość, False)
                        Case "Kamsoft_XML"
                            Kamsoft_XML(Zawartość, False)
                        Case "Kamsoft_KT0"
                            Kamsoft_KT0(Zawartość, False)
                        Case "Eurocash_TXT"
                            ' This handler also receives SafeFileName, the chosen file's name
                            ' without its folder.
                            Eurocash_TXT(Zawartość, OpenFileDialog1.SafeFileName, False)
                        Case "Polcan (xml)"
                            Polcan(Zawartość, False)
                        Case "PGP (xml)"
                            Colop(Zawartość, False)
                        Case "Optima (xml)"
                            Optima(Zawartość, False)
                        Case "Rejs Sp. z o.o. (csv)"
                            Rejs_Sp_zoo_CSV(Zawartość, OpenFileDialog1.SafeFileName, False)
                        Case "ZIAJA (xml)"
                            ZIAJA_XML(Zawartość, False)
                        Case "Subiekt EPP"
                            Subiekt_EPP(Zawartość, False)
                        Case "TOPTEL"
                            TOPTEL(Zawartość, False)
                        Case "E-Smart Digital Media S.A."
                            E_Smart_Digital_Media(Zawartość, False)
                        Case "Press Glass sp. z o.o."
                            Press_Glass(Zawartość, False)
                        Case "Yawal S.A."
                            Yawal(Zawartość, False)
                        Case "TRYUMF sp. z o. o."
                            TRYUMF(Zawartość, False)
                        Case "BERTUS"
                            BERTUS(Zawartość, False)
                        Case "Peppol_eu"
                            Peppol_eu(Zawartość, False)
                        Case "SBS Sp. z o.o."
                            SBS_Sp_z_oo(Zawartość, False)
                        Case "Decco S.A."
                            Decco_S_A_(Zawartość, False)
                        Case "Faktura_XML_AR (np. ARInvoices1000.xml)"
                            Faktura_XML_AR(Zawartość, False)
                        Case "JPK_FA_v4"
                            JPK_FA_v4(Zawartość, False)
                        Case "TelForceOne"
                            TelForceOne(Zawartość, False)
                        Case "wFirma (np. zamowienie30271-2024.csv)"
                            wFirma_csv(Zawartość, False)
                        Case "DIFOX (np. 74994405.csv)"
                            DIFOX_csv(Zawartość, False)
                        Case Else
                            oo()
                    End Select


                Catch ex As Exception

                    JK_Progres_Ukryj(JK_Progres)
                    ' The exception text is appended to the message, so the user sees why parsing
                    ' failed.
                    JK_Komunikat(_Tlo.Brak, _Ikona.Blad, "", "Błąd odczytu pliku||Może wybrany jest zły typ pliku? ||" & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

                End Try
                '------------------------------------------------------------------------------------

            ElseIf dekoder = "XLS" Then

                '------------------------------------------------------------------------------------
                Try

                    ' Only the list is reset here; JK_Dokument is recreated just for the first
                    ' spreadsheet format.
                    JK_Dokumenty = New System.Collections.Generic.List(Of _Dokument)

                    Select Case ComboBox_TypPliku.Text

                        Case "Beck+Heun"
                            JK_Dokument = New _Dokument
                            JK_Dokument.Naglowek.DDf_Symbol = JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString
                            JK_Dokument.Naglowek.RodzajDokumentu = CInt(JK_Rejestry.Rejestr_Odczytaj("Rodzaj dokumentu", False).ToString)
                            JK_Dokument.Naglowek.TypDokumentu = CInt(JK_Rejestry.Rejestr_Odczytaj("Typ dokumentu", False).ToString)
                            ' The handler receives the full path, not file text, because it reads
                            ' the workbook itself.
                            Beck_Heun_xls(OpenFileDialog1.FileName, False)
                        Case "TEKNOMET_Sprzedaz_xls"
                            'XLS XLSX Excel 2007+
                            TEKNOMET_Sprzedaz_xls(OpenFileDialog1.FileName, False)
                        Case "TEKNOMET_Zakup_xls"
                            TEKNOMET_Zakup_xls(OpenFileDialog1.FileName, False)
                        Case Else
                            oo()
                    End Select

                Catch ex As Exception

                    JK_Progres_Ukryj(JK_Progres)
                    JK_Komunikat(_Tlo.Brak, _Ikona.Blad, "", "Błąd odczytu pliku||Może wybrany jest zły typ pliku? ||" & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

                End Try
                '------------------------------------------------------------------------------------

            End If

            ' The display stage runs even after a parse error, so the form shows whatever the
            ' handler managed to fill before failing.
            Try
                If Not IsNothing(JK_Dokumenty) Then

                    ' A non-empty list means the handler produced separate documents; an empty one
                    ' means the result, if any, is in JK_Dokument.
                    If JK_Dokumenty.Count > 0 Then

                        ' The two spreadsheet formats of this branch keep the header values their
                        ' handlers set; every other format is overwritten from the registry.
                        If ComboBox_TypPliku.Text <> "TEKNOMET_Sprzedaz_xls" And ComboBox_TypPliku.Text <> "TEKNOMET_Zakup_xls" Then
                            '-
                            Dim Symbol_dokumentu As String = JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString
                            ' The registry is read once before the loop instead of three times per
                            ' document.
                            Dim Rodzaj_Dokumentu As String = JK_Rejestry.Rejestr_Odczytaj("Rodzaj dokumentu", False).ToString
                            Dim Typ_Dokumentu As String = JK_Rejestry.Rejestr_Odczytaj("Typ dokumentu", False).ToString
                            '-
                            Dim DOK As _Dokument
                            '-
                            For i As Integer = 0 To JK_Dokumenty.Count - 1
                                ' The item is copied out, changed and written back, so the update
                                ' holds even if _Dokument is a value type.
                                DOK = JK_Dokumenty.Item(i)
                                DOK.Naglowek.DDf_Symbol = Symbol_dokumentu
                                DOK.Naglowek.RodzajDokumentu = CInt(Rodzaj_Dokumentu)
                                DOK.Naglowek.TypDokumentu = CInt(Typ_Dokumentu)
                                JK_Dokumenty.Item(i) = DOK
                            Next i
                            '-
                        End If

                        ' The label always starts at the first document, for example "(1 z 3)"
                        ' when three documents were loaded.
                        Label11.Text = "Numer dokumentu:" & vbCrLf & "(" & 1 & " z " & JK_Dokumenty.Count & ")"
                        _numer_aktualnego_dokumentu = 0
                        ' The position count comes from the first document, for example "liczba
                        ' pozycji: 12" when its Pozycje array has 12 elements.
                        Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokumenty(0).Pozycje.Length
                        Button_PoprzedniDokument.Enabled = False
                        ' With three documents, Next and Last are enabled and Previous and First
                        ' stay off, because the view starts at index 0.
                        Button_NastępnyDokument.Enabled = If(JK_Dokumenty.Count > 1, True, False)
                        Button_PierwszyDokument.Enabled = False
                        Button_OstatniDokument.Enabled = If(JK_Dokumenty.Count > 1, True, False)


                        ' The first document is decoded for display with the currently selected
                        ' format.
                        Dekodowanie_Dokumentu(JK_Dokumenty(0), _Wybrany_Format, True)
                        ' _numer_aktualnego_dokumentu was just set to 0, so this makes JK_Dokument
                        ' the first list item, which the navigation buttons move from.
                        JK_Dokument = JK_Dokumenty(_numer_aktualnego_dokumentu)

                        If JK_Dokumenty.Count > 1 Then

                            ' The progress indicator is hidden first so it does not cover the
                            ' message about the number of documents.
                            JK_Progres_Ukryj(JK_Progres)
                            JK_Komunikat(_Tlo.Informacja, _Ikona.Karteczka, "", "||Ilość wczytanych dokumentów: " & JK_Dokumenty.Count & "||Użyj przycisków Następny dokument / Poprzedni dokument|do przełączania się pomiędzy wczytanymi dokumentami.", "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)

                            ' _numer_aktualnego_dokumentu is zero-based, so one is added for
                            ' display, giving "Dokument (1 z 3)" for three documents.
                            GroupBox1.Text = "Dokument (" & _numer_aktualnego_dokumentu + 1 & " z " & JK_Dokumenty.Count & ")"
                        Else

                            GroupBox1.Text = "Dokument (1 z 1)"

                        End If

                    Else

                        ' No documents in the list: navigation is switched off and the single
                        ' JK_Dokument is shown instead.
                        Label11.Text = "Numer dokumentu:"
                        Button_PoprzedniDokument.Enabled = False
                        Button_NastępnyDokument.Enabled = False
                        Button_PierwszyDokument.Enabled = False
                        Button_OstatniDokument.Enabled = False


                        ' If the handler failed before filling anything, this shows the empty
                        ' document created before parsing.
                        Dekodowanie_Dokumentu(JK_Dokument, _Wybrany_Format, True)


                    End If
                Else

                    ' This covers a list that was never created; the form falls back to the
                    ' single-document view, the same as an empty list.
                    Label11.Text = "Numer dokumentu:"
                    Button_PoprzedniDokument.Enabled = False
                    Button_NastępnyDokument.Enabled = False
                    Button_PierwszyDokument.Enabled = False
                    Button_OstatniDokument.Enabled = False

                    Dekodowanie_Dokumentu(JK_Dokument, _Wybrany_Format, True)
                End If


            Catch ex As Exception

                JK_Progres_Ukryj(JK_Progres)
                ' Errors in the display stage use the same message text as parse errors, with the
                ' exception text added.
                JK_Komunikat(_Tlo.Brak, _Ikona.Blad, "", "Błąd odczytu pliku XML||Może wybrany jest zły typ pliku? ||" & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

            End Try

            ' Hiding again here covers every path, including successful loads and those where a
            ' catch block already hid the indicator.
            JK_Progres_Ukryj(JK_Progres)
            '- - - 
            DGV_Pozycje.ClearSelection()
            '- - - 
        End If
    End Sub

#End Region
End Class
