' Loads source documents into a shared list and imports one or all of them into the accounting
' database after logging in through JK_CDN_Logowanie_OPT. The documents live in
' JK_Module_XML2OPT_PZ.JK_Dokumenty and JK_Dokument. For each document being imported,
' Dekodowanie_Dokumentu fills DGV_Pozycje, and the grid's status column then decides whether
' Zapisz_PLIK may run. Documents whose foreign number contains a configured substring are skipped.
' After a document is added, Form5 can follow for a sales document. Changing the file type clears
' the list and the grid, so a file must be loaded again before importing.
Imports ADODB
Imports System.Drawing.Printing
Imports System.Net.Mime.MediaTypeNames
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta


#Region "1. I Etap"
    ''' <summary>
    ''' Clears the "brak w OPT" filter and earlier statuses before Wczytaj_PLIK reloads, so old
    ''' settings don't hide rows of the new file. It then shows a timed hint and trims memory.
    ''' </summary>
    Private Sub Button_Wczytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj.Click

        CheckBox_brakwOPT.Checked = False
        Call JK_Bibliotekax_4.Module_Form_Status.Form_Status_Kasuj_Poprzedne_Statusy()

        Call Wczytaj_PLIK()

        Call JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Tlo_7_CZARNAYCZCONKA, _Ikona.Wykrzyknik_3_4, "", "||Pamiętaj, że 2 x klik na kod towaru / EAN / Nr Kat lub nazwę towaru|skopiuje ją do wyszukiwarki.", "", _Button_Ikona.Zaakceptuj, "", _Button_Ikona.Brak, False, 1, System.Windows.Forms.DialogResult.OK, 10, "", _Button_Ikona.Brak, Nothing)
        Call JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()


    End Sub

#End Region

#Region "2. II Etap POŁĄCZ"


    ''' <summary>
    ''' Import runs only after a successful login, and Wylogowanie closes that session when import
    ''' ends. A failed login goes straight to JK_Powiedz(False).
    ''' </summary>
    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Call JK_Bibliotekax_4.Module_JK_Funkcje.JK_Powiedz(True)

        If JK_Bibliotekax_4.JK_Module_Optima.JK_CDN_Logowanie_OPT("KB;HA", ComboBox_Bazy_Wielofirmowosc, New CDNBase.Application, JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Login, False, Nothing, False) = True Then


            ' Holds a semicolon-separated list of substrings. Empty tokens, from an empty setting
            ' or a trailing ";", are ignored later in Importuj_Jak_Nie_Pomijaj_Dokument.
            Dim pomijaj_Dokumenty As String = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Pomijaj dokumenty zawierające w numerze dokumentu ciąg znaków", False).ToString.Trim
            Dim pomijaj_Dokumenty2() As String = pomijaj_Dokumenty.Split(";")

            ' The all-or-current question appears only with two or more documents. With zero or
            ' one, the outer Else branch runs.
            If Not IsNothing(JK_Module_XML2OPT_PZ.JK_Dokumenty) AndAlso JK_Module_XML2OPT_PZ.JK_Dokumenty.Count > 1 Then
                If JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Tlo_3_CZARWONA, _Ikona.Pytajnik_3_5, "", "||Czy generować wszystkie dokumenty czy tylko bieżący?", "Wszystkie", _Button_Ikona.Brak, "Bieżący", _Button_Ikona.Brak, True, -1, System.Windows.Forms.DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing) = JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat_DialogResult_Enum.Button_1 Then
                    Dim zakladac_towary As Boolean = False
                    ' The answer applies to every document in the loop. The "Bieżący" path never
                    ' creates goods.
                    If JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Tlo_32_POMARANCZOWA, _Ikona.Pytajnik_3_5, "", "||Czy zakładać automatycznie brakujące towary?", "Tak, zakładaj towary", _Button_Ikona.Brak, "Nie zakładaj towarów", _Button_Ikona.Brak, True, -1, System.Windows.Forms.DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing) = JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat_DialogResult_Enum.Button_1 Then
                        zakladac_towary = True
                    End If

                    ' Each pass makes document i current, rebuilds the grid for it and imports it.
                    ' The form shows the last document until the first-document click after the
                    ' loop.
                    For i As Integer = 0 To JK_Module_XML2OPT_PZ.JK_Dokumenty.Count - 1
                        _numer_aktualnego_dokumentu = i

                        ' First/previous need a predecessor, and next/last need a successor. With
                        ' 3 documents and i = 0, only next and last are enabled; with i = 2, only
                        ' first and previous.
                        Button_PierwszyDokument.Enabled = ((JK_Module_XML2OPT_PZ.JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu - 1) >= 0))
                        Button_PoprzedniDokument.Enabled = ((JK_Module_XML2OPT_PZ.JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu - 1) >= 0))
                        Button_NastępnyDokument.Enabled = ((JK_Module_XML2OPT_PZ.JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu + 1) <= (JK_Module_XML2OPT_PZ.JK_Dokumenty.Count - 1)))
                        Button_OstatniDokument.Enabled = ((JK_Module_XML2OPT_PZ.JK_Dokumenty.Count > 1) And ((_numer_aktualnego_dokumentu + 1) <= (JK_Module_XML2OPT_PZ.JK_Dokumenty.Count - 1)))

                        ' + binds tighter than &, so the position is shown 1-based: i = 0 of 3
                        ' gives "(1 z 3)".
                        Label11.Text = "Numer dokumentu:" & vbCrLf & "(" & _numer_aktualnego_dokumentu + 1 & " z " & JK_Module_XML2OPT_PZ.JK_Dokumenty.Count & ")"
                        GroupBox1.Text = "Dokument (" & _numer_aktualnego_dokumentu + 1 & " z " & JK_Module_XML2OPT_PZ.JK_Dokumenty.Count & ")"

                        Call Dekodowanie_Dokumentu(JK_Module_XML2OPT_PZ.JK_Dokumenty(_numer_aktualnego_dokumentu), _Wybrany_Format, False)

                        JK_Module_XML2OPT_PZ.JK_Dokument = JK_Module_XML2OPT_PZ.JK_Dokumenty(_numer_aktualnego_dokumentu)

                        ' The filter changes only row visibility, and Zapisz_Click still checks
                        ' hidden rows. Zapisz_Click unchecks the box, so after the first imported
                        ' document later passes show all rows.
                        If CheckBox_brakwOPT.Checked = True Then
                            For Each row_linia As DataGridViewRow In DGV_Pozycje.Rows
                                If row_linia.Cells("DGV_Pozycje_Status").Value = "brak w OPT" Then
                                    row_linia.Visible = True
                                Else
                                    row_linia.Visible = False
                                End If

                            Next
                        Else
                            For Each row_linia As DataGridViewRow In DGV_Pozycje.Rows
                                row_linia.Visible = True

                            Next
                        End If

                        Button_Zapisz.Text = "Rozpocznij import dokumentu" & " " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Module_XML2OPT_PZ.JK_Dokumenty(_numer_aktualnego_dokumentu).Pozycje.Length
                        Button_Zapisz.Enabled = True
                        Button_Porownaj_z_ZD.Enabled = True
                        Button_ZapiszDokumeny.Enabled = True

                        Call DGV_Pozycje.ClearSelection()
                        Call Importuj_Jak_Nie_Pomijaj_Dokument(JK_Module_XML2OPT_PZ.JK_Dokument, pomijaj_Dokumenty2, zakladac_towary)
                    Next

                    Call Button_PierwszyDokument.PerformClick()
                Else
                    ' Uses JK_Dokument as already set by navigation, without taking it again from
                    ' the list.
                    Call Importuj_Jak_Nie_Pomijaj_Dokument(JK_Module_XML2OPT_PZ.JK_Dokument, pomijaj_Dokumenty2, False)
                End If

            Else

                ' Reached with zero or one loaded documents. It takes the document at the current
                ' index from the list.
                JK_Module_XML2OPT_PZ.JK_Dokument = JK_Module_XML2OPT_PZ.JK_Dokumenty(_numer_aktualnego_dokumentu)
                Call Importuj_Jak_Nie_Pomijaj_Dokument(JK_Module_XML2OPT_PZ.JK_Dokument, pomijaj_Dokumenty2, False)
            End If

            JK_Bibliotekax_4.JK_Module_Optima.Wylogowanie(Nothing, False)
        End If
        Call JK_Bibliotekax_4.Module_JK_Funkcje.JK_Powiedz(False)

    End Sub

    ''' <summary>
    ''' Skips the import when any non-empty token occurs in the foreign number. InStr is 1-based and
    ''' returns 0 when absent: token "KOR" in "FV/KOR/12" gives 4, so that document is skipped. The
    ''' Boolean result of Zapisz_Click is not used here.
    ''' </summary>
    Private Sub Importuj_Jak_Nie_Pomijaj_Dokument(ByVal JK_Dokument As _Dokument, ByVal pomijaj_Dokumenty2() As String, ByVal zakladac_towary As Boolean)
        Dim pomijac As Boolean = False
        For Each towar As String In pomijaj_Dokumenty2
            If towar <> "" AndAlso InStr(JK_Dokument.Naglowek.NumerObcy, towar) > 0 Then
                pomijac = True
                Exit For
            End If
        Next

        If pomijac = False Then
            Call Zapisz_Click(zakladac_towary)
        End If
    End Sub
    ''' <summary>
    ''' Locks the form during the save and re-enables it at the end on either branch. Returns True
    ''' only when Zapisz_PLIK was called.
    ''' </summary>
    Private Function Zapisz_Click(zakladac_towary As Boolean) As Boolean
        CheckBox_brakwOPT.Checked = False
        Me.Enabled = False
        Button_Zapisz.Enabled = False
        Button_Porownaj_z_ZD.Enabled = False
        Button_ZapiszDokumeny.Enabled = False
        Dim pozwalaj_zapisac As Boolean

        If JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = True Then
            Call JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Tlo_32_POMARANCZOWA, _Ikona.Wykrzyknik_3_4, "", "||Wersja DEMO zapisisuje tylko 2 pozycje do dokumentu do Optimy!", "", _Button_Ikona.Zaakceptuj, "", _Button_Ikona.Brak, False, -1, System.Windows.Forms.DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
        End If


        If zakladac_towary = True Then
            ' Called directly, because PerformClick does nothing while the form is disabled. It
            ' walks every document, so the one being imported is decoded again afterwards.
            Dim _numer_importowanego_dokumentu As Integer = _numer_aktualnego_dokumentu
            Call Button_DodajTowar_Wiele_Click(Button_DodajTowar_Wiele, EventArgs.Empty)
            _numer_aktualnego_dokumentu = _numer_importowanego_dokumentu
            Call Dekodowanie_Dokumentu(JK_Module_XML2OPT_PZ.JK_Dokumenty(_numer_aktualnego_dokumentu), _Wybrany_Format, True)
            JK_Module_XML2OPT_PZ.JK_Dokument = JK_Module_XML2OPT_PZ.JK_Dokumenty(_numer_aktualnego_dokumentu)
            ' Locked again after the handler, so the form stays disabled until the end of this
            ' function.
            Me.Enabled = False
        End If

        ' An empty grid blocks the save. So does any row, visible or hidden, with status "brak w
        ' OPT".
        pozwalaj_zapisac = DGV_Pozycje.Rows.Count > 0
        For Each row_linia As DataGridViewRow In DGV_Pozycje.Rows
            If row_linia.Cells("DGV_Pozycje_Status").Value = "brak w OPT" Then
                pozwalaj_zapisac = False
                Exit For
            End If
        Next

        If pozwalaj_zapisac = False Then
            JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(_Tlo.Tlo_32_POMARANCZOWA, _Ikona.Wykrzyknik_1_2, "", "|Znalazłem pozycje, które nie są zamapowane!||Proszę zamapować te pozycje albo dodać nowe towary!||Przerywam import!", "", _Button_Ikona.Zaakceptuj, "", _Button_Ikona.Brak, False, -1, System.Windows.Forms.DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
        Else
            ' _Czy_Kontrola_z_ZD is passed on to Dodaj_PZ as Czy_ZD.
            If _Czy_Kontrola_z_ZD = True Then
                Call Zapisz_PLIK(True)
            Else
                Call Zapisz_PLIK(False)

            End If

        End If

        Me.Enabled = True
        Return pozwalaj_zapisac
    End Function

    ''' <summary>
    ''' Runs sql.txt from the application folder only when sys.objects has no user table of that
    ''' name. The EAN SQL function is added on every call.
    ''' </summary>
    Private Sub Sprawdz_Tabele()
        Dim tabela2 As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_XML2OPT_PZ_Mapowania]') AND type in (N'U')", "", False, 0)

        If tabela2.Rows.Count = 0 Then
            Dim sr1 As New IO.StreamReader(JK_Bibliotekax_4.Module_JK_Funkcje.JK_LastChar(My.Application.Info.DirectoryPath, "\") & "sql.txt")
            Dim sql1 As String = ""
            sql1 = sr1.ReadToEnd
            sr1.Close()
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie(sql1, False, 0)
        End If
        JK_Bibliotekax_4.Module_JK_Tabele.Dodaj_Funkcje_SQL_JK_EANx("")
    End Sub

    Private Sub Zapisz_PLIK(Czy_ZD As Boolean)
        ' "TAK" in any casing, with any surrounding spaces, sets True; any other value sets False.
        _D_Wplywu_Now = If(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy jako datę wpływy ustawić datę bieżącą", False).ToString.Trim.ToUpper = "TAK", True, False)

        ' dodano is late-bound. Element 0 is compared with -1 and used as the document ID, and
        ' element 1 is used as its document type.
        Dim dodano As Object = Dodaj_PZ(Czy_ZD)
        If JK_Module_XML2OPT_PZ.Wlacz_generowanie_dokumentu_sprzedazy = True Then
            ' A value of -1 in the first element skips the sales-document form.
            If dodano(0) <> -1 Then

                Dim f As New Form5
                f.Czy_Dokument_Dodatkowy = False
                f.DokumentID = dodano(0)
                f.DokumentTypDokumentu = dodano(1)
                f.DokumentRodzaj = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Rodzaj dokumentu sprzedaży", False).ToString
                f.DokumentTyp = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Typ dokumentu sprzedaży", False).ToString
                f.DokumentSymbol = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu sprzedaży", False).ToString
                ' Form5 gets the new document's identifiers and, from the registry, the
                ' sales-document settings and the price-increase percent. It is shown modally, so
                ' oo() runs only after it closes.
                f.NumericUpDown_Procent.Value = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Procent podniesienia ceny", False)
                f.ShowDialog()

                Call JK_Bibliotekax_4.Module_JK_Funkcje.oo()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Discards all loaded documents, the current document and the grid rows, and disables saving
    ''' and navigation. A file must be loaded again before import.
    ''' </summary>
    Private Sub ComboBox_TypPliku_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_TypPliku.SelectedIndexChanged

        Button_Zapisz.Text = "Rozpocznij import dokumentu" & " " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
        Button_Zapisz.Enabled = False
        Button_Porownaj_z_ZD.Enabled = False
        Button_ZapiszDokumeny.Enabled = False
        CheckBox_brakwOPT.Checked = False

        JK_Module_XML2OPT_PZ.JK_Dokumenty = New List(Of _Dokument)
        JK_Module_XML2OPT_PZ.JK_Dokument = New JK_Module_XML2OPT_PZ._Dokument


        DGV_Pozycje.Rows.Clear()
        CheckBox_brakwOPT.Checked = False

        Button_Zapisz.Enabled = False
        Button_Porownaj_z_ZD.Enabled = False
        Button_ZapiszDokumeny.Enabled = False
        Button_PoprzedniDokument.Enabled = False
        Button_NastępnyDokument.Enabled = False
        Button_PierwszyDokument.Enabled = False
        Button_OstatniDokument.Enabled = False

        ' While _load is set, the selection is not written back. Otherwise the index is stored
        ' under a key built from the selected database's value.
        If _load = False Then
            JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Wybrany typ pliku " & ComboBox_Bazy_Wielofirmowosc.SelectedItem.value, ComboBox_TypPliku.SelectedIndex & "", False)
        End If
        ' _Wybrany_Format is later passed to Dekodowanie_Dokumentu.
        _Wybrany_Format = Oddaj_Numer_Formatu(ComboBox_TypPliku.Text)
    End Sub

#End Region
End Class
