' Copies selected product fields and named price values from the current company's CDN tables into
' matching products in other SQL databases, for every item on a warehouse document. Settings read
' through Rejestr_Odczytaj switch the feature on and name the target databases, the lookup field,
' the fields to copy and the price names. For each item and each target database, two UPDATE
' statements run in order, first the product fields and then the prices. The status window gets
' progress lines from Form_Status_Dodaj_Opis.
Imports JK_Bibliotekax_4
Imports System.Data.SqlClient
Imports CDNBase
Imports CDNHlmn
Imports CDNHeal
Imports System.Runtime.InteropServices
Imports ADODB
Imports JK_Bibliotekax_4.Module_JK_Form_DataGridView

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta
#Region "---------------- Dane wspólne formy -------------------------------------------------------------------"

#End Region

#Region "-------- Aktualizacja_Towarow_W_Innych_Bazach ---------"
    Private Sub Aktualizacja_Towarow_W_Innych_Bazach(rDokument As CDNHlmn.DokumentHaMag)
        ' The setting is trimmed and upper-cased before the comparison, so "tak" or " Tak " also
        ' enable the update. Any other value skips the whole method.
        If Rejestr_Odczytaj("Czy aktualizować towary w innych bazach <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK" Then
            Form_Status_Dodaj_Opis("#SAktualizacja danyych w innych bazach...", False, "", False, False)

            Dim Tablica_bazy() As String = Rejestr_Odczytaj("Nazwy SQL baz do aktualizacji rozdzielone średnikiem", False).ToString.Trim.Split(";"c)
            Dim Pole_Odszukaj As String = Rejestr_Odczytaj("Nazwa pola do odszukania towaru w innych bazach", False).ToString.Trim
            Dim Pole_Aktualizuj() As String = Rejestr_Odczytaj("Nazwy pól do aktualizacji w innych bazach rozdzielone średnikiem", False).ToString.Trim.Split(";"c)
            Dim Cena_Aktualizuj() As String = Rejestr_Odczytaj("Nazwy cen do aktualizacji w innych bazach rozdzielone średnikiem", False).ToString.Trim.Split(";"c)


            Dim Sql As String = ""
            Dim Wartosc_Odnalezienia As String = ""
            Dim Liczba_Zaktualizowanych_Pozycji As Integer = 0

            Dim Serwer_Baza As String = ""
            ' With a licence number above 1 and the multi-company combo present, the acronym is
            ' the first ';'-separated part of the combo text. Otherwise it comes from the
            ' Serwer_Baza_Akronim setting.
            If _Licencja_WersjaNr > 1 Then
                If Not IsNothing(ComboBox_Bazy_Wielofirmowosc) Then
                    Dim Tablica_bazyKontrahent As String() = ComboBox_Bazy_Wielofirmowosc.Text.Split(";"c)
                    Dim Polaczenie As String = "Data Source=" + _Serwer + ";Initial Catalog=" + ComboBox_Bazy_Wielofirmowosc.SelectedItem.value + ";" + IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" + _Serwer_User + ";password=" + _Serwer_Haslo).ToString
                    Serwer_Baza = Tablica_bazyKontrahent(0)
                Else
                    Serwer_Baza = Rejestr_Odczytaj("Serwer_Baza_Akronim", False)
                End If
            Else
                Serwer_Baza = Rejestr_Odczytaj("Serwer_Baza_Akronim", False)
            End If


            For Each xD As CDNHlmn.ElementHaMag In rDokument.Elementy
                For Each Baza_SQL As String In Tablica_bazy
                    ' The match on the field name is exact and case-sensitive. A name outside
                    ' these four leaves Wartosc_Odnalezienia as it was for the previous item
                    ' (empty at first).
                    Select Case Pole_Odszukaj
                        Case "Twr_Kod"
                            Wartosc_Odnalezienia = xD.TowarKod
                        Case "Twr_EAN"
                            Wartosc_Odnalezienia = xD.TowarEAN
                        Case "Twr_NumerKat"
                            Wartosc_Odnalezienia = xD.TowarNumerKat
                        Case "Twr_KodDostawcy"
                            Wartosc_Odnalezienia = xD.TowarKodDostawcy
                    End Select
                    Form_Status_Dodaj_Opis("#S      aktualizacja towaru (" + Wartosc_Odnalezienia + ")...", False, "", False, False)

                    Sql = ""
                    ' The first field gets no leading comma because Sql is still blank. For
                    ' example, "Twr_Nazwa;Twr_Opis" yields "Twr_Nazwa = Towary_1.Twr_Nazwa ,
                    ' Twr_Opis = Towary_1.Twr_Opis".
                    For Each Pole_Sql As String In Pole_Aktualizuj
                        If Sql.Trim <> "" Then Sql += " , "
                        Sql += $" {Pole_Sql} =  Towary_1.{Pole_Sql.Trim}"
                    Next
                    Sql = $"Update {Baza_SQL}.CDN.Towary set {Sql}"
                    ' The target rows are joined to the unqualified source table on the lookup
                    ' field. The WHERE clause limits the update to this item's value, with single
                    ' quotes doubled.
                    Sql += $" FROM {Baza_SQL}.CDN.Towary INNER JOIN CDN.Towary AS Towary_1 ON {Baza_SQL}.CDN.Towary.{Pole_Odszukaj} = Towary_1.{Pole_Odszukaj}  where {Baza_SQL}.cdn.Towary.{Pole_Odszukaj} = '{Replace(Wartosc_Odnalezienia, "'", "''")}' "
                    ' The value returned by Tabela_WykonajPolecenie_Baza is shown as the number of
                    ' products updated.
                    Liczba_Zaktualizowanych_Pozycji = Tabela_WykonajPolecenie_Baza(Baza_SQL, Sql, 0)
                    Form_Status_Dodaj_Opis($"#S      zaktualizowano {Liczba_Zaktualizowanych_Pozycji} towarów.", False, "", False, False)

                    Sql = ""
                    ' This builds the quoted list for the IN clause. For example,
                    ' "Detaliczna;Hurtowa 1" becomes "'Detaliczna' , 'Hurtowa 1'".
                    For Each Cena_Sql As String In Cena_Aktualizuj
                        If Sql.Trim <> "" Then Sql += " , "
                        Sql += $"'{Replace(Cena_Sql.Trim, "'", "''")}'"
                    Next
                    ' The price row is copied only where the source and target share the same
                    ' TwC_TwCNumer. Its price definition name in the source CDN.DefCeny must also
                    ' appear in the list.
                    Sql = $"Update {Baza_SQL}.CDN.TwrCeny set TwC_Wartosc =  TwrCeny_1.TwC_Wartosc FROM {Baza_SQL}.CDN.TwrCeny INNER JOIN {Baza_SQL}.CDN.Towary ON {Baza_SQL}.CDN.TwrCeny.TwC_TwrID = {Baza_SQL}.CDN.Towary.Twr_TwrID INNER JOIN CDN.Towary AS Towary_1 ON {Baza_SQL}.CDN.Towary.{Pole_Odszukaj} = Towary_1.{Pole_Odszukaj} INNER JOIN CDN.TwrCeny AS TwrCeny_1 ON TwrCeny_1.TwC_TwrID = Towary_1.Twr_TwrID AND TwrCeny_1.TwC_TwCNumer = {Baza_SQL}.CDN.TwrCeny.TwC_TwCNumer INNER JOIN CDN.DefCeny ON DfC_DfCID = TwrCeny_1.TwC_TwCNumer  where {Baza_SQL}.cdn.Towary.{Pole_Odszukaj} = '{Replace(Wartosc_Odnalezienia, "'", "''")}' and DfC_Nazwa in ({Sql}) "
                    Liczba_Zaktualizowanych_Pozycji = Tabela_WykonajPolecenie_Baza(Baza_SQL, Sql, 0)
                    Form_Status_Dodaj_Opis($"#S      zaktualizowano {Liczba_Zaktualizowanych_Pozycji} cen towarów.", False, "", False, False)

                Next
            Next
            Form_Status_Dodaj_Opis("#SKoniec aktualizacji danyych w innych bazach.", False, "", False, False)
        End If
    End Sub
#End Region

End Class
