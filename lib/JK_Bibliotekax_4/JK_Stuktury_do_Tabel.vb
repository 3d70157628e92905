''' <summary>Conversion of the library's structures into DataSets.</summary>
Public Module JK_Stuktury_do_Tabel

    ''' <summary>
    ''' The contractors as a DataSet: table "Podmioty" (one row per contractor, Lp = its 0-based position) and table
    ''' "Adresy" (one row per further address, Podmiot_Lp pointing at its contractor), joined by the relation
    ''' "Podmioty_Adresy". The progress bar (may be Nothing) shows the contractors done.
    ''' </summary>
    Public Function Podmioty2DataSet(Podmioty As JK_Struktury.Podmioty_Class, Pasek As ToolStripProgressBar) As DataSet
        Dim ds As New DataSet("Podmioty")
        Dim tp As DataTable = ds.Tables.Add("Podmioty")
        tp.Columns.Add("Lp", GetType(Integer))
        tp.Columns.Add("PodmiotTyp", GetType(String))
        tp.Columns.Add("KntID", GetType(Integer))
        For Each kolumna As String In {"Kod", "Nazwa", "Nazwa1", "Nazwa2", "Nazwa3", "Nip_Kraj", "Nip", "Regon", "PESEL", "Kategoria", "Kategoria_Opis", "Adres_Ulica", "Adres_KodPocztowy", "Adres_Miasto", "KontaBankowe"}
            tp.Columns.Add(kolumna, GetType(String))
        Next
        tp.PrimaryKey = {tp.Columns("Lp")}

        Dim ta As DataTable = ds.Tables.Add("Adresy")
        ta.Columns.Add("Podmiot_Lp", GetType(Integer))
        ta.Columns.Add("TypAdresu", GetType(String))
        For Each kolumna As String In {"Ulica", "NrDomu", "NrLokalu", "AdresDodatkowy", "KodPocztowy", "Miasto", "Poczta", "Gmina", "Powiat", "Wojewodztwo", "Kraj", "Kraj_ISO", "Telefon", "Email", "KontoBankowe"}
            ta.Columns.Add(kolumna, GetType(String))
        Next

        If Not IsNothing(Pasek) Then
            Pasek.Minimum = 0
            Pasek.Maximum = Math.Max(1, Podmioty.Podmioty.Count)
            Pasek.Value = 0
        End If

        ' Constraints stay off while rows are added and are checked again once the relation
        ' exists; every Adresy row carries the lp of the contractor added just before it, so each
        ' Podmiot_Lp matches an Lp.
        ds.EnforceConstraints = False
        For lp As Integer = 0 To Podmioty.Podmioty.Count - 1
            Dim p As JK_Struktury.Podmiot = Podmioty.Podmioty(lp)
            ' Values follow the column order above; bank accounts are joined with ";", e.g.
            ' accounts "A" and "B" give "A;B".
            tp.Rows.Add(lp, p.PodmiotTyp.ToString, p.KntID, p.Kod, p.Nazwa, p.Nazwa1, p.Nazwa2, p.Nazwa3, p.Nip_Kraj, p.Nip, p.Regon, p.PESEL, p.Kategoria, p.Kategoria_Opis,
                        p.Adres.Ulica, p.Adres.KodPocztowy, p.Adres.Miasto, String.Join(";", p.KontaBankowe))
            For Each a As JK_Struktury.Adresy_Class.Adres In p.Adresy_Class.Adresy
                ta.Rows.Add(lp, a.TypAdresu.ToString, a.Ulica, a.NrDomu, a.NrLokalu, a.AdresDodatkowy, a.KodPocztowy, a.Miasto, a.Poczta, a.Gmina, a.Powiat, a.Wojewodztwo, a.Kraj, a.Kraj_ISO, a.Telefon, a.Email, a.KontoBankowe)
            Next
            ' The bar moves only every 500 contractors and on the last one. For 1200 contractors
            ' it is set at lp 0, 500, 1000 and 1199, to 1, 501, 1001 and 1200, and 1200 equals
            ' Maximum. DoEvents lets the window repaint during the loop.
            If Not IsNothing(Pasek) AndAlso (lp Mod 500 = 0 OrElse lp = Podmioty.Podmioty.Count - 1) Then
                Pasek.Value = lp + 1
                Application.DoEvents()
            End If
        Next
        ds.Relations.Add("Podmioty_Adresy", tp.Columns("Lp"), ta.Columns("Podmiot_Lp"))
        ds.EnforceConstraints = True
        Return ds
    End Function

End Module
