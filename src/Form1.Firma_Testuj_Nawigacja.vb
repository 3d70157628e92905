' Handles a form for importing documents into a chosen company database. Double-clicking a
' position copies its name or one of its codes into the product search and runs the filter.
' Switching company reconnects to the selected database and reloads the warehouse and file-type
' choices. Selecting a product enables mapping buttons based on the selected position's status.
' The first and last navigation buttons show one document from the loaded list. The company switch
' and the file test both clear the loaded documents and turn the import and navigation buttons
' off.
Imports System.Data.SqlClient
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Rejestry

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Copies a position's name or code into the product search box, then clicks the filter button
    ''' so the product list is filtered at once. Header rows (RowIndex -1) are ignored.
    ''' </summary>
    Private Sub DGV_Pozycje_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_Pozycje.CellDoubleClick
        If e.RowIndex > -1 Then
            If DGV_Pozycje.Columns(e.ColumnIndex).Name = "DGV_Pozycje_Nazwa" Then
                TextBox2.Text = DGV_Pozycje.Rows(e.RowIndex).Cells(e.ColumnIndex).Value & ""
                Me.Button_Towary_Filtruj.PerformClick()
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Zielony,
                                       _Ikona.Informacja,
                                       "",
                                       "||Skopiowano nazwę do wyszukiwania.")
            ElseIf DGV_Pozycje.Columns(e.ColumnIndex).Name = "DGV_Pozycje_Kod" Then
                ' The code cell holds the main code, EAN and catalogue number on separate lines.
                ' Trim removes the line feed left after splitting CR LF text on CR alone.
                Dim kod As String = DGV_Pozycje.Rows(e.RowIndex).Cells(e.ColumnIndex).Value & ""
                Dim kod_t() As String = kod.Split(Chr(13))
                Dim kod_glowny As String = kod_t(0).Trim
                Dim kod_ean As String = kod_t(1).Trim
                Dim kod_katalogowy As String = kod_t(2).Trim
                ' The user is asked only when at least two of the three parts are non-empty. For
                ' example, "A1", "5901" and "" leads to the question. "A1", "" and "" copies the
                ' whole cell, and trimming it gives "A1".
                If (kod_glowny <> "" And kod_ean <> "") Or (kod_glowny <> "" And kod_katalogowy <> "") Or (kod_ean <> "" And kod_katalogowy <> "") Then
                    ' A button label is passed as empty when its part is empty. OK stands for the
                    ' main code, No for the EAN, and any other result for the catalogue number.
                    Dim r As DialogResult = JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Zielony,
                                                       _Ikona.Pytanie,
                                                       "",
                                                       "||Co skopiować do wyszukiwania?",
                                                       IIf(kod_t(0).Trim <> "", "Kod towaru", ""),
                                                       _Button_Ikona.Nie,
                                                       IIf(kod_t(1).Trim <> "", "EAN", ""),
                                                       _Button_Ikona.Nie,
                                                       False,
                                                       -1,
                                                       DialogResult.OK,
                                                       -1,
                                                       IIf(kod_t(2).Trim <> "", "Nr.Kat", ""))
                    If r = DialogResult.OK Then
                        TextBox2.Text = kod_glowny
                        Me.Button_Towary_Filtruj.PerformClick()
                        JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Zielony,
                                       _Ikona.Informacja,
                                       "",
                                       "||Skopiowano kod towaru do wyszukiwania.")

                    ElseIf r = DialogResult.No Then
                        TextBox2.Text = kod_ean
                        Me.Button_Towary_Filtruj.PerformClick()
                        JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Zielony,
                                       _Ikona.Informacja,
                                       "",
                                       "||Skopiowano EAN do wyszukiwania.")
                    Else
                        TextBox2.Text = kod_katalogowy
                        Me.Button_Towary_Filtruj.PerformClick()
                        JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Zielony,
                                       _Ikona.Informacja,
                                       "",
                                       "||Skopiowano nr.katalogowy do wyszukiwania.")
                    End If


                Else
                    TextBox2.Text = CStr(DGV_Pozycje.Rows(e.RowIndex).Cells(e.ColumnIndex).Value & "").Trim
                    Me.Button_Towary_Filtruj.PerformClick()
                    JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Zielony,
                                       _Ikona.Informacja,
                                       "",
                                       "||Skopiowano do wyszukiwania.")

                End If

            End If
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

    End Sub

    ''' <summary>
    ''' Czy_Zmiana_Firmy stays True for the whole switch, including the combo box changes below that
    ''' may raise their own events.
    ''' </summary>
    Private Sub ComboBox_Bazy_Wielofirmowosc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_Bazy_Wielofirmowosc.SelectedIndexChanged
        Czy_Zmiana_Firmy = True
        Me.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
        Me.Button_Zapisz.Enabled = False
        Me.Button_Porownaj_z_ZD.Enabled = False
        Me.Button_ZapiszDokumeny.Enabled = False
        Me.CheckBox_brakwOPT.Checked = False
        ' Documents loaded under the previous company are discarded. Import, compare, save and the
        ' navigation buttons stay disabled until a document is shown again.
        JK_Dokumenty = New List(Of _Dokument)
        JK_Dokument = New _Dokument
        DGV_Pozycje.Rows.Clear()
        Me.Button_PoprzedniDokument.Enabled = False
        Me.Button_NastępnyDokument.Enabled = False
        Me.Button_PierwszyDokument.Enabled = False
        Me.Button_OstatniDokument.Enabled = False

        ' Reconnecting and checking tables happen only when the licence version number is above 1.
        If Module_JK_Licencja._Licencja_WersjaNr > 1 Then
            ' The catalogue is the Value of the selected company item. Authentication is either
            ' Windows integrated security or the stored user and password, following the server
            ' setting.
            Dim connStr As String = "Data Source=" + Module_JK_Tabele._Serwer +
          ";Initial Catalog=" +
         ComboBox_Bazy_Wielofirmowosc.SelectedItem.value +
           ";" +
           IIf(Module_JK_Tabele._Serwer_Integrated_Security,
               "Integrated Security=True",
          "user id=" & Module_JK_Tabele._Serwer_User & ";password=" & Module_JK_Tabele._Serwer_Haslo).ToString
            ' Closing the previous connection is wrapped so that any failure here does not stop
            ' the switch.
            Try
                Connection_Baza.Close()
            Catch ex As Exception

            End Try
            Connection_Baza = New SqlConnection(connStr)
            Connection_Baza.Open()
            ' Recreates the shared command on the new connection with a 15-second timeout, so
            ' later commands go to the selected company.
            Tabela_WykonajPolecenie_Baza_Command = New SqlCommand()
            Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
            Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15 'sekund
            Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
            Tabeal_STAT()
            Sprawdz_Tabele()
            Tabeal_Komunikaty("")
            Me.Button_Odswiez.PerformClick()
            Dim DTT As DataTable = Tabela_Select("Gru_Nazwa", "CDN.Grupy", "(Gru_Typ = 32)", "", False, 0)
            ' The unit mapping is one registry string of "#"-separated "FROM^TO" pairs. It is
            ' created with the default pairs when missing.
            Dim sOneString As String = Rejestr_Odczytaj_DopiszJakNieMa("Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR")
            Dim saMultiString() As String = sOneString.Split("#")
            ' Each group name gets an identity pair in upper case, added unless already present in
            ' any letter case. For example, group "kg" appends "#KG^KG" when "KG^KG" is absent.
            For Each DTR As DataRow In DTT.Rows
                Dim Czy_dodac_do_rejestru As Boolean = True
                For Each s In saMultiString
                    If s.ToUpper = (DTR("Gru_Nazwa") & "^" & DTR("Gru_Nazwa")).ToString.ToUpper Then
                        Czy_dodac_do_rejestru = False
                        Exit For
                    End If
                Next

                If Czy_dodac_do_rejestru Then
                    ' The registry value is read again before each append, so several additions in
                    ' one pass build on each other instead of overwriting.
                    sOneString = Rejestr_Odczytaj("Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", False)
                    Rejestr_Zapisz("Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", sOneString & "#" & (DTR("Gru_Nazwa") & "^" & DTR("Gru_Nazwa")).ToString.ToUpper, False)
                End If
            Next
        End If

        ' Only active warehouses are listed, ordered by symbol and shown as "[symbol] name". The
        ' value behind each entry is Mag_MagId.
        ComboBox_Magazyn.DataSource = Tabela_Select("Mag_MagId, '[' + Mag_Symbol + '] ' + Mag_Nazwa as nazwa", "CDN.Magazyny", "(Mag_NieAktywny = 0)", "Mag_Symbol", False, 0)

        ComboBox_Magazyn.DisplayMember = "nazwa"
        ComboBox_Magazyn.ValueMember = "Mag_MagId"
        ' The registry key includes the database name, so each company keeps its own choice. The
        ' list position is stored, not Mag_MagId, and it defaults to the first entry. A position
        ' beyond the list selects the last warehouse, or none when there is none.
        ComboBox_Magazyn.SelectedIndex = Math.Min(CInt(Rejestr_Odczytaj_DopiszJakNieMa("Wybrany magazyn " & Me.ComboBox_Bazy_Wielofirmowosc.SelectedItem.value, "0")), ComboBox_Magazyn.Items.Count - 1)

        ' Setting SelectedIndex on an empty list would throw, so the stored file type is restored
        ' only when types exist; a stored type beyond the list selects the last one.
        If ComboBox_TypPliku.Items.Count > 0 Then ComboBox_TypPliku.SelectedIndex = Math.Min(CInt(Rejestr_Odczytaj_DopiszJakNieMa("Wybrany typ pliku " & Me.ComboBox_Bazy_Wielofirmowosc.SelectedItem.value, "0")), ComboBox_TypPliku.Items.Count - 1)

        oo()
        Czy_Zmiana_Firmy = False
    End Sub

    ''' <summary>
    ''' Updates the mapping and product buttons for the current pair of selections. Nothing is done
    ''' while _load is set.
    ''' </summary>
    Private Sub DGV_Towary_SelectionChanged(sender As Object, e As EventArgs) Handles DGV_Towary.SelectionChanged
        If _load Then Exit Sub
        If DGV_Pozycje.SelectedCells.Count > 0 And DGV_Towary.SelectedCells.Count > 0 Then
            ' The position is not yet in the product base. It can be mapped to the selected
            ' product only when Czy_umozliwic_mapowania_towarow allows mapping, and it can be
            ' added or edited.
            If DGV_Pozycje.SelectedRows(0).Cells("DGV_Pozycje_Status").Value = "brak w OPT" Then
                Button_Mapuj.Enabled = Czy_umozliwic_mapowania_towarow
                Button_MapowanieUsun.Enabled = False
                Button_DodajTowar.Enabled = True
                Button_DodajTowar_Wiele.Enabled = True
                Button_DodajTowar_Wiele_Opcje.Enabled = True
                ToolStripMenuItem2.Enabled = True
                Button_Edytuj.Enabled = True
                ' The caption pairs the trimmed code cell of the position with only the first line
                ' of the product's TOWAR cell.
                Button_Mapuj.Text = "Mapuj towary: " & vbNewLine & DGV_Pozycje.Rows(DGV_Pozycje.SelectedCells(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Trim & " <==> " & DGV_Towary.Rows(DGV_Towary.SelectedCells(0).RowIndex).Cells("TOWAR").Value.ToString.Split(Chr(13))(0)
            ElseIf DGV_Pozycje.SelectedRows(0).Cells("DGV_Pozycje_Status").Value <> "brak w OPT" And (DGV_Pozycje.SelectedRows(0).Cells("DGV_Pozycje_Status_Mapowanie").Value & "" = "1") Then
                Button_MapowanieUsun.Enabled = Czy_umozliwic_mapowania_towarow
                Button_Mapuj.Enabled = False
                oo()
            Else
                ' Any other status allows neither mapping nor removal. Adding products stays
                ' enabled while the context menu item is disabled.
                Button_Mapuj.Enabled = False
                Button_MapowanieUsun.Enabled = False
                Button_DodajTowar.Enabled = True
                Button_DodajTowar_Wiele.Enabled = True
                Button_DodajTowar_Wiele_Opcje.Enabled = True
                ToolStripMenuItem2.Enabled = False
                Button_Mapuj.Text = "Mapuj towary (wskaż poycję po lewej i po prawej) "
            End If
        Else
            ' Without a selection in both grids, mapping and removal are off. Only editing and the
            ' menu item still depend on the position's status.
            Button_Mapuj.Enabled = False
            Button_MapowanieUsun.Enabled = False
            If DGV_Pozycje.SelectedRows.Count > 0 AndAlso DGV_Pozycje.SelectedRows(0).Cells("DGV_Pozycje_Status").Value = "brak w OPT" Then
                Button_DodajTowar.Enabled = True
                Button_DodajTowar_Wiele.Enabled = True
                Button_DodajTowar_Wiele_Opcje.Enabled = True
                ToolStripMenuItem2.Enabled = True
                Button_Edytuj.Enabled = True
            Else
                Button_DodajTowar.Enabled = True
                Button_DodajTowar_Wiele.Enabled = True
                Button_DodajTowar_Wiele_Opcje.Enabled = True
                ToolStripMenuItem2.Enabled = False
                Button_Edytuj.Enabled = False
            End If

            Button_Mapuj.Text = "Mapuj towary (wskaż poycję po lewej i po prawej) "
        End If
    End Sub

    Private Sub Button_Odswiez_Click(sender As Object, e As EventArgs) Handles Button_Odswiez.Click

    End Sub

    ''' <summary>
    ''' Opens Form4 modally in test mode. The reset below runs only after that dialog is closed.
    ''' </summary>
    Private Sub Button_TestujPlik_Click(sender As Object, e As EventArgs) Handles Button_TestujPlik.Click
        Dim f_f As New Form4
        f_f.Czy_Testowanie = True
        f_f.ShowDialog(Me)
        ' This resets the same state as a company switch after the file is tested, since the
        ' parsers in test mode leave their documents and turn the import buttons on.
        Me.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
        Me.Button_Zapisz.Enabled = False
        Me.Button_Porownaj_z_ZD.Enabled = False
        Me.Button_ZapiszDokumeny.Enabled = False
        Me.CheckBox_brakwOPT.Checked = False
        JK_Dokumenty = New List(Of _Dokument)
        JK_Dokument = New _Dokument
        DGV_Pozycje.Rows.Clear()
        Me.Button_PoprzedniDokument.Enabled = False
        Me.Button_NastępnyDokument.Enabled = False
        Me.Button_PierwszyDokument.Enabled = False
        Me.Button_OstatniDokument.Enabled = False
    End Sub


    ''' <summary>
    ''' Shows the first loaded document. The form is disabled meanwhile so no other clicks arrive
    ''' while the document is decoded.
    ''' </summary>
    Private Sub Button_PierwszyDokument_Click(sender As Object, e As EventArgs) Handles Button_PierwszyDokument.Click
        Me.Enabled = False
        _numer_aktualnego_dokumentu = 0

        ' Backward buttons need an earlier document and forward buttons need a later one. For 3
        ' documents at index 0, First and Previous are off while Next and Last are on. With a
        ' single document all four are off.
        Me.Button_PierwszyDokument.Enabled = (JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu - 1) >= 0)
        Me.Button_PoprzedniDokument.Enabled = (JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu - 1) >= 0)
        Me.Button_NastępnyDokument.Enabled = (JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu + 1) <= (JK_Dokumenty.Count - 1))
        Me.Button_OstatniDokument.Enabled = (JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu + 1) <= (JK_Dokumenty.Count - 1))
        ' The position is shown 1-based, so index 0 of 3 reads "(1 z 3)".
        Me.Label11.Text = "Numer dokumentu:" & vbNewLine & "(" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"

        ' The current document is decoded with the selected format. JK_Dokument then points at
        ' that same list entry.
        Dekodowanie_Dokumentu(JK_Dokumenty(_numer_aktualnego_dokumentu), _Wybrany_Format, True)
        JK_Dokument = JK_Dokumenty(_numer_aktualnego_dokumentu)

        ' The "brak w OPT" filter is applied after decoding, so it acts on the rows present at
        ' that point. When the box is unchecked, every row is shown.
        If CheckBox_brakwOPT.Checked Then
            For Each R As DataGridViewRow In DGV_Pozycje.Rows
                R.Visible = R.Cells("DGV_Pozycje_Status").Value = "brak w OPT"
            Next
        Else
            For Each R As DataGridViewRow In DGV_Pozycje.Rows
                R.Visible = True
            Next
        End If

        ' The button caption adds the number of positions in the shown document. Import, compare
        ' and save are turned on now that a document is loaded.
        Me.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokumenty(_numer_aktualnego_dokumentu).Pozycje.Length
        Me.Button_Zapisz.Enabled = True
        Me.Button_Porownaj_z_ZD.Enabled = True
        Me.Button_ZapiszDokumeny.Enabled = True

        DGV_Pozycje.ClearSelection()
        Me.GroupBox1.Text = "Dokument (" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Mirrors the first-document handler, but selects the last index, Count - 1.
    ''' </summary>
    Private Sub Button_OstatniDokument_Click(sender As Object, e As EventArgs) Handles Button_OstatniDokument.Click
        Me.Enabled = False
        _numer_aktualnego_dokumentu = JK_Dokumenty.Count - 1

        ' For 3 documents at index 2, First and Previous are on while Next and Last are off,
        ' because index 3 would pass the end.
        Me.Button_PierwszyDokument.Enabled = (JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu - 1) >= 0)
        Me.Button_PoprzedniDokument.Enabled = (JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu - 1) >= 0)
        Me.Button_NastępnyDokument.Enabled = (JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu + 1) <= (JK_Dokumenty.Count - 1))
        Me.Button_OstatniDokument.Enabled = (JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu + 1) <= (JK_Dokumenty.Count - 1))
        Me.Label11.Text = "Numer dokumentu:" & vbNewLine & "(" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"

        Dekodowanie_Dokumentu(JK_Dokumenty(_numer_aktualnego_dokumentu), _Wybrany_Format, True)
        JK_Dokument = JK_Dokumenty(_numer_aktualnego_dokumentu)

        ' The same status filter as in the first-document handler is applied to the freshly
        ' decoded rows.
        If CheckBox_brakwOPT.Checked Then
            For Each R As DataGridViewRow In DGV_Pozycje.Rows
                R.Visible = R.Cells("DGV_Pozycje_Status").Value = "brak w OPT"
            Next
        Else
            For Each R As DataGridViewRow In DGV_Pozycje.Rows
                R.Visible = True
            Next
        End If

        Me.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokumenty(_numer_aktualnego_dokumentu).Pozycje.Length
        Me.Button_Zapisz.Enabled = True
        Me.Button_Porownaj_z_ZD.Enabled = True
        Me.Button_ZapiszDokumeny.Enabled = True

        ' Clearing the selection leaves no position selected after the grid is refilled. The form
        ' is enabled again only after every update is done.
        DGV_Pozycje.ClearSelection()
        Me.GroupBox1.Text = "Dokument (" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"
        Me.Enabled = True
    End Sub
End Class
