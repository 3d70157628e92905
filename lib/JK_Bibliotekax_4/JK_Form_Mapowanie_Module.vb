''' <summary>
''' Mapping of the units and payment forms written in supplier files to Optima's, through a setting of the form
''' "FROM^TO#FROM^TO" (e.g. "PCE^SZT#L^LITR#L.^LITR").
''' </summary>
Public Module JK_Form_Mapowanie_Module

    ''' <summary>
    ''' The unit that Wartosc maps to through the setting Klucz (written with Mapowanie_Domyslne when it is not stored
    ''' yet): the TO of the first entry whose FROM equals the unit (trimmed, case-insensitive); Domyslna when no entry
    ''' matches or the unit is empty. The Boolean is passed as False by every caller and changes nothing.
    ''' </summary>
    Public Function Oddaj_Mapowanie_JM(Wartosc As String, Domyslna As String, Klucz As String, Mapowanie_Domyslne As String, Optional Opcja As Boolean = False) As String
        Return Oddaj_Mapowanie(Wartosc, Domyslna, Klucz, Mapowanie_Domyslne)
    End Function

    ''' <summary>
    ''' The payment form that Wartosc maps to through the setting Klucz (e.g. "Kasa^gotówka#Bank^przelew"), by the
    ''' same rule as Oddaj_Mapowanie_JM; Domyslna when no entry matches.
    ''' </summary>
    Public Function Oddaj_Mapowanie_Formy_Platnosci(Wartosc As String, Domyslna As String, Klucz As String, Mapowanie_Domyslne As String, Optional Opcja As Boolean = False) As String
        Return Oddaj_Mapowanie(Wartosc, Domyslna, Klucz, Mapowanie_Domyslne)
    End Function

    Private Function Oddaj_Mapowanie(Wartosc As String, Domyslna As String, Klucz As String, Mapowanie_Domyslne As String) As String
        Dim szukana As String = If(Wartosc, "").Trim
        If szukana = "" Then Return Domyslna
        Dim mapowanie As String = JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa(Klucz, Mapowanie_Domyslne)
        For Each wpis As String In mapowanie.Split("#"c)
            Dim i As Integer = wpis.IndexOf("^"c)
            If i < 0 Then Continue For
            If String.Equals(wpis.Substring(0, i).Trim, szukana, StringComparison.OrdinalIgnoreCase) Then Return wpis.Substring(i + 1).Trim
        Next
        Return Domyslna
    End Function

End Module
