Imports System.Data.SqlClient
Imports JK_Bibliotekax_4

''' <summary>
''' The library's SQL data layer (Module_JK_Tabele) against the SQL Server stand-in, called as the
''' program calls it, with Form1 started as the program starts it (connected, mapping table made):
''' the program's own T-SQL selects, a mapping row saved and removed, an update into the second
''' company through three-part names, failing statements reported and not thrown, the connection
''' and the function dbo.JK_EAN_x. Rows made here have codes starting with BT and are removed.
''' </summary>
Public Class BazaTests

#Region "Pomocnicze"

    ''' <summary>A code no other run has used, e.g. BT-5F3A21C0.</summary>
    Friend Shared Function Nowy_Kod(Przedrostek As String) As String
        ' Appends the first eight hex digits of a fresh GUID, upper-cased, to the prefix. "BT-"
        ' gives a code like "BT-5F3A21C0"; the "N" format has no hyphens, so those eight
        ' characters are always hex digits.
        Return Przedrostek & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
    End Function

    ''' <summary>The tests' own set-up and clean-up in a company database, on a connection of their own; values go in as @p0, @p1, ...</summary>
    Friend Shared Function Wykonaj_SQL(Baza As String, Sql As String, ParamArray Wartosci() As Object) As Integer
        ' Takes the library's server, user and password but sets its own catalog. Set-up and
        ' clean-up can then reach either company database without moving the library's shared
        ' connection or going through its error routing, and a failure here throws into the test.
        Dim Polaczenie As New SqlConnectionStringBuilder With {.DataSource = Module_JK_Tabele._Serwer, .InitialCatalog = Baza,
                                                                .UserID = Module_JK_Tabele._Serwer_User, .Password = Module_JK_Tabele._Serwer_Haslo}
        ' Each call opens and closes its own connection, so nothing is kept from one call to the
        ' next.
        Using c As New SqlConnection(Polaczenie.ConnectionString)
            c.Open()
            Using k As New SqlCommand(Sql, c)
                For i As Integer = 0 To Wartosci.Length - 1
                    ' Values become @p0, @p1, ... in argument order. Nothing is sent as DBNull,
                    ' because a parameter whose Value is Nothing is left out of the command and
                    ' the statement then fails for a missing parameter.
                    k.Parameters.AddWithValue("@p" & i, If(Wartosci(i), DBNull.Value))
                Next
                ' Returns the number of rows affected, e.g. 1 for one inserted product.
                Return k.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>The products' statement of Aktualizacja_Towarow_W_Innych_Bazach for one product and database.</summary>
    Private Shared Function Polecenie_Aktualizacji(Baza_SQL As String, Pole_Odszukaj As String, Wartosc_Odnalezienia As String, Pole_Aktualizuj() As String) As String
        ' The SET list starts empty and gains one assignment per field name.
        Dim Sql As String = ""
        For Each Pole_Sql As String In Pole_Aktualizuj
            ' A separator goes in before every field but the first, since Sql is blank only before
            ' the first assignment. For {"Twr_Nazwa", "Twr_Opis"} the list becomes " Twr_Nazwa =
            ' Towary_1.Twr_Nazwa ,  Twr_Opis =  Towary_1.Twr_Opis".
            If Sql.Trim <> "" Then Sql += " , "
            ' Each target column takes the same column of Towary_1; only the source side is
            ' trimmed.
            Sql += $" {Pole_Sql} =  Towary_1.{Pole_Sql.Trim}"
        Next
        ' The target has a three-part name (database.CDN.Towary), so the update lands in Baza_SQL
        ' whatever database the connection is on.
        Sql = $"Update {Baza_SQL}.CDN.Towary set {Sql}"
        ' The joined CDN.Towary has no database part, so it resolves in the connection's own
        ' database. Rows are copied from there into Baza_SQL where the lookup column matches,
        ' limited to the one value, with apostrophes doubled inside the quoted literal.
        Sql += $" FROM {Baza_SQL}.CDN.Towary INNER JOIN CDN.Towary AS Towary_1 ON {Baza_SQL}.CDN.Towary.{Pole_Odszukaj} = Towary_1.{Pole_Odszukaj}  where {Baza_SQL}.cdn.Towary.{Pole_Odszukaj} = '{Replace(Wartosc_Odnalezienia, "'", "''")}' "
        Return Sql
    End Function

#End Region

    ''' <summary>
    ''' Sends the program's own select texts through Tabela_Select as written, so the server must
    ''' accept each construct: string +, CASE, nested outer joins, correlated subqueries, ODBC
    ''' escapes and three-part names.
    ''' </summary>
    <Fact>
    Public Sub Select_programu_z_konstrukcjami_TSQL()
        ' Starts the main window as the program does: connected to CDN_Demo, with the mapping
        ' table made for the later selects to find.
        Program.Form1()
        Program.Wykonaj(Sub()
                            ' k collects every message window raised in the block. The block ends
                            ' by requiring it empty, so a select that failed and was reported
                            ' fails the test even if its table looked plausible.
                            Using k As New Okna
                                ' Form1.Dekodowanie_Dokumentu: '+', CASE, nested RIGHT OUTER JOIN .. INNER JOIN .. ON .. ON.
                                Dim Towary As DataTable = Module_JK_Tabele.Tabela_Select("Twr_Flaga, Twr_Stawka, Twr_Nazwa, Twr_KodDostawcy, Twr_NumerKat" _
                                   & ", Twr_Kod, Twr_TwGGIDNumer, '[' + CDN.TwrGrupy.TwG_Kod + '] ' + CDN.TwrGrupy.TwG_Nazwa as nazwa, Twr_EAN" _
                                   & ", Twr_JM, TwE_EAN, TwE_JM" _
                                   & ", case when Twr_JM = Twe_JM then 1 else CDN.TwrJMZ.TwJZ_JMPrzelicznikL end as TwJZ_JMPrzelicznikL" _
                                   & ", case when Twr_JM = Twe_JM then 1 else CDN.TwrJMZ.TwJZ_JMPrzelicznikM end as TwJZ_JMPrzelicznikM " _
                                   & " ", "CDN.TwrJMZ RIGHT OUTER JOIN" _
                                   & " CDN.TwrEan ON CDN.TwrJMZ.TwJZ_JM = CDN.TwrEan.TwE_JM AND CDN.TwrJMZ.TwJZ_TwrId = CDN.TwrEan.TwE_TwrId RIGHT OUTER JOIN" _
                                   & " CDN.Towary INNER JOIN" _
                                   & " CDN.TwrGrupy ON CDN.Towary.Twr_TwGGIDNumer = CDN.TwrGrupy.TwG_GIDNumer ON CDN.TwrEan.TwE_TwrId = CDN.Towary.Twr_TwrId" _
                                   , "Twr_Kod = N'KAWA-ARAB-1KG'")
                                ' The right outer joins give one row per EAN of the product, so
                                ' KAWA-ARAB-1KG with two EANs yields two rows, each carrying the
                                ' product and its group.
                                Assert.Equal(2, Towary.Rows.Count)
                                ' nazwa is '[' + group code + '] ' + group name, concatenated by
                                ' the server.
                                Assert.Equal("[SPOŻYWCZE] Artykuły spożywcze", Towary.Rows(0)("nazwa"))
                                ' The EAN in the product's basic unit meets the CASE branch Twr_JM
                                ' = Twe_JM and gets 1 without reading TwrJMZ.
                                Assert.Equal(1, CInt(Towary.Select("TwE_EAN = '5901234123457'")(0)("TwJZ_JMPrzelicznikL")))
                                ' The other EAN belongs to an extra unit, so the CASE falls
                                ' through to the converter stored for that unit, 6.
                                Assert.Equal(6, CInt(Towary.Select("TwE_EAN = '5905550002014'")(0)("TwJZ_JMPrzelicznikL")))

                                ' Form1.Button_Edytuj_Click: ISNULL over TOP(1) in a correlated subquery, in the condition and in the columns.
                                Dim Szukaj_Twr_Kod As String = "(ISNULL ((SELECT  top(1)  TwE_EAN FROM CDN.TwrEan AS TwrEan_1 WHERE (TwE_TwrID = CDN.Towary.Twr_TwrId) AND (TwE_JM = CDN.TwrJMZ.TwJZ_JM)), '') = '5905550002014') OR (CDN.Towary.Twr_EAN = '5905550002014')"
                                ' The subquery gives each unit row its own EAN, or '' through
                                ' ISNULL. The condition compares that value with the searched
                                ' code, so only the unit owning the EAN passes.
                                Dim TablicaJM As DataTable = Module_JK_Tabele.Tabela_Select("CDN.Towary.Twr_JM, CDN.TwrJMZ.TwJZ_JM, CDN.TwrJMZ.TwJZ_JMPrzelicznikL, CDN.TwrJMZ.TwJZ_JMPrzelicznikM, CDN.Towary.Twr_EAN, ISNULL ((SELECT top(1) TwE_EAN FROM CDN.TwrEan WHERE (TwE_TwrID = CDN.Towary.Twr_TwrId) AND (TwE_JM = CDN.TwrJMZ.TwJZ_JM)), '') AS TwE_EAN, CDN.Towary.Twr_Kod",
                                  "CDN.TwrJMZ RIGHT OUTER JOIN CDN.Towary ON CDN.TwrJMZ.TwJZ_TwrID = CDN.Towary.Twr_TwrId",
                                  Szukaj_Twr_Kod, "", False, 0)
                                ' One row only: the OPAK unit row of KAWA-ARAB-1KG, whose EAN is
                                ' the one searched for.
                                Assert.Equal(1, TablicaJM.Rows.Count)
                                Assert.Equal("KAWA-ARAB-1KG", TablicaJM.Rows(0)("Twr_Kod"))
                                Assert.Equal("OPAK", TablicaJM.Rows(0)("TwJZ_JM"))
                                Assert.Equal("5905550002014", TablicaJM.Rows(0)("TwE_EAN"))

                                ' Form31.Wypelnij_StawkiVAT: CASE over CAST, SUBSTRING and LTRIM, LIKE, ORDER BY a CAST.
                                Dim Stawki As DataTable = Module_JK_Tabele.Tabela_Select("case CAST(SUBSTRING(Kon_Wartosc, 7,1 ) AS int) when 2 then cast( cast( cast( ltrim(SUBSTRING(Kon_Wartosc, 1, 4) ) as decimal(10,0)) as int) as nvarchar(5)) when 4 then 'np' when 1 then 'zw' end AS Stawka ",
                                                                                    "CDN.Konfig",
                                                                                    "(Kon_Numer = 301) and Kon_Wartosc like '%PL' ",
                                                                                    "CAST(SUBSTRING(Kon_Wartosc, 1, 4) AS numeric(5, 2)) desc", True, 0)
                                ' The Stawka texts in the order the server returned them.
                                Dim Lista As List(Of String) = Stawki.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Stawka"))).ToList
                                ' The ORDER BY on the numeric prefix of Kon_Wartosc puts the three
                                ' percentage rates first, highest first: 23, 8, 5.
                                Assert.Equal({"23", "8", "5"}, Lista.Take(3))
                                ' The remaining rates are compared after an ordinal sort, so the
                                ' order the server gives them among themselves does not matter;
                                ' only the set 0, np, zw is checked.
                                Assert.Equal({"0", "np", "zw"}, Lista.Skip(3).OrderBy(Function(s) s, StringComparer.Ordinal))

                                ' Form1.DodajTowar ({fn UCASE}), Form3.GenerujEAN (LEN, MAX), Form1.Sprawdz_Tabele (N'', [brackets]),
                                ' the library's company list (a three-part name).
                                Dim JM As DataTable = Module_JK_Tabele.Tabela_Select("{ fn UCASE(Gru_Nazwa) } + ' (1/1)' as JM", "CDN.Grupy", "Gru_Typ = 32", "Gru_Nazwa", False, 0)
                                ' { fn UCASE(...) } is an ODBC escape inside a select list; each
                                ' unit name comes back upper-cased with ' (1/1)' appended.
                                Assert.Contains("SZT (1/1)", JM.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("JM"))))
                                ' MAX over the 13-character EANs that lie strictly between the two
                                ' bounds.
                                Dim EAN As DataTable = Module_JK_Tabele.Tabela_Select("max(TwE_EAN) as EAN", "cdn.TwrEan", "TwE_EAN> '2000000000008' and TwE_EAN< '2999999999991' and LEN(TwE_EAN)=13", "", False, 0)
                                ' An aggregate without GROUP BY returns exactly one row even when
                                ' no EAN matches.
                                Assert.Equal(1, EAN.Rows.Count)
                                ' That row holds either NULL, when no code in the range exists, or
                                ' a 13-digit code starting with 2.
                                Assert.True(IsDBNull(EAN.Rows(0)("EAN")) OrElse CStr(EAN.Rows(0)("EAN")) Like "2############")
                                ' The mapping table exists as a user table once Form1 has started.
                                Assert.Equal(1, Module_JK_Tabele.Tabela_Select("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_XML2OPT_PZ_Mapowania]') AND type in (N'U')", "", False, 0).Rows.Count)
                                ' The three-part name reaches the configuration database's company
                                ' list over the company connection.
                                Dim Bazy As DataTable = Module_JK_Tabele.Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN_KNF_Konfiguracja.CDN.Bazy", "Baz_Nieaktywna = 0", "Baz_Nazwa", False, 0)
                                ' Active companies in Baz_Nazwa order give CDN_Demo, then
                                ' CDN_Demo2.
                                Assert.Equal({"CDN_Demo", "CDN_Demo2"}, Bazy.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Baz_NazwaBazy"))))
                                ' None of the selects raised a message window.
                                Assert.Empty(k.Komunikaty)
                            End Using
                        End Sub)
    End Sub

    <Fact>
    Public Sub Mapowanie_zapisane_odczytane_i_usuniete()
        ' The mapping row is saved and read back under this format number with type 1.
        Const Format As Integer = 9301
        ' The prefix holds an apostrophe and Polish letters, so the insert and delete must double
        ' the apostrophe and keep the letters through N'' literals. The random tail keeps rows
        ' from separate runs apart.
        Dim Kod_Pliku As String = Nowy_Kod("BT'ŻÓŁW-")
        ' Form1.Dekodowanie_Dokumentu: the mappings of a format with their products (CHAR(13) + CHAR(10), nested joins).
        Dim Mapowania As Func(Of DataRow()) = Function() Module_JK_Tabele.Tabela_Select("Twr_Stawka, Twr_JMCalkowite, Twr_SplitPay,JK_XML2OPT_PZ_Mapowania_Wartosc1, JK_XML2OPT_PZ_Mapowania.JK_XML2OPT_PZ_Mapowania_Wartosc2, CDN.Towary.Twr_TwGGIDNumer, '[' + CDN.TwrGrupy.TwG_Kod + '] ' + char(13) + char(10) + CDN.TwrGrupy.TwG_Nazwa AS nazwa, CDN.Towary.Twr_JM, CDN.TwrJMZ.TwJZ_JM, CDN.TwrJMZ.TwJZ_JMPrzelicznikL, CDN.TwrJMZ.TwJZ_JMPrzelicznikM, CDN.TwrEan.TwE_EAN, CDN.TwrEan.TwE_JM, CDN.Towary.Twr_EAN" _
                                                , "CDN.TwrJMZ INNER JOIN CDN.TwrEan ON CDN.TwrJMZ.TwJZ_JM = CDN.TwrEan.TwE_JM RIGHT OUTER JOIN JK_XML2OPT_PZ_Mapowania INNER JOIN CDN.Towary ON JK_XML2OPT_PZ_Mapowania.JK_XML2OPT_PZ_Mapowania_Wartosc2 = CDN.Towary.Twr_Kod INNER JOIN CDN.TwrGrupy ON CDN.Towary.Twr_TwGGIDNumer = CDN.TwrGrupy.TwG_GIDNumer ON CDN.TwrEan.TwE_TwrID = CDN.Towary.Twr_TwrId AND CDN.TwrJMZ.TwJZ_TwrID = CDN.Towary.Twr_TwrId" _
                                                , "(JK_XML2OPT_PZ_Mapowania_Format = " & Format & ") AND (JK_XML2OPT_PZ_Mapowania_Typ = " & CInt(1) & ")"
                                                ).Rows.Cast(Of DataRow).Where(Function(r) CStr(r("JK_XML2OPT_PZ_Mapowania_Wartosc1")) = Kod_Pliku).ToArray
        ' Starting the window connects and makes JK_XML2OPT_PZ_Mapowania before the insert needs
        ' it. Mapowania is only a delegate; its select runs later, on the forms' thread.
        Program.Form1()
        Program.Wykonaj(Sub()
                            Using k As New Okna
                                ' The Finally removes the row over the tests' own connection, so a
                                ' failed assertion does not leave it behind.
                                Try
                                    ' Form1.Button_Mapuj_Click
                                    Module_JK_Tabele.Tabela_Insert("JK_XML2OPT_PZ_Mapowania", "JK_XML2OPT_PZ_Mapowania_Format, JK_XML2OPT_PZ_Mapowania_Typ, JK_XML2OPT_PZ_Mapowania_Wartosc1, JK_XML2OPT_PZ_Mapowania_Wartosc2", Format & "," & 1 & ",N'" & Replace(Kod_Pliku, "'", "''") & "',N'" & Replace("KAWA-ARAB-1KG" & "", "'", "''") & "'", "JK_XML2OPT_PZ_Mapowania_ID", "JK_XML2OPT_PZ_Mapowania_ID", False, 0)
                                    ' The select returns every type-1 mapping of the format with
                                    ' its product, group, unit and EAN. The Where then keeps only
                                    ' rows whose file code is this run's, so rows from other runs
                                    ' of the same format do not count.
                                    Dim Wiersze As DataRow() = Mapowania()
                                    ' Exactly one row for this run's code after the insert.
                                    Assert.Single(Wiersze)
                                    Assert.Equal("KAWA-ARAB-1KG", Wiersze(0)("JK_XML2OPT_PZ_Mapowania_Wartosc2"))
                                    ' char(13) + char(10) in the select is the same pair as
                                    ' vbCrLf, so the group label spans two lines.
                                    Assert.Equal("[SPOŻYWCZE] " & vbCrLf & "Artykuły spożywcze", Wiersze(0)("nazwa"))
                                    ' The joins pair the product with its extra unit and the EAN
                                    ' of that same unit, so the row carries OPAK and its EAN.
                                    Assert.Equal("OPAK", Wiersze(0)("TwJZ_JM"))
                                    Assert.Equal("5905550002014", Wiersze(0)("TwE_EAN"))

                                    ' Form1.Button_MapowanieUsun_Click
                                    Assert.Equal(1, Module_JK_Tabele.Tabela_WykonajPolecenie("delete from JK_XML2OPT_PZ_Mapowania where JK_XML2OPT_PZ_Mapowania_Format = " & Format &
                                                                       " and JK_XML2OPT_PZ_Mapowania_Wartosc1 = '" & Kod_Pliku.Trim.Replace("'", "''") & "'" &
                                                                       " and JK_XML2OPT_PZ_Mapowania_Wartosc2 = '" & "KAWA-ARAB-1KG".Trim.Replace("'", "''") & "'" &
                                                                       " and JK_XML2OPT_PZ_Mapowania_Typ = " & 1, False, 0))
                                    ' After the delete, the same delegate finds nothing for this
                                    ' run's code.
                                    Assert.Empty(Mapowania())
                                    Assert.Empty(k.Komunikaty)
                                Finally
                                    ' Deletes by file code only, through a parameter, so the
                                    ' apostrophe needs no doubling. If the delete above worked,
                                    ' this removes nothing.
                                    Wykonaj_SQL("CDN_Demo", "DELETE FROM dbo.JK_XML2OPT_PZ_Mapowania WHERE JK_XML2OPT_PZ_Mapowania_Wartosc1 = @p0", Kod_Pliku)
                                End Try
                            End Using
                        End Sub)
    End Sub

    <Fact>
    Public Sub Aktualizacja_towaru_w_drugiej_firmie_nazwa_trzyczlonowa()
        ' A fresh code, so the pair of products made here cannot meet a sample product.
        Dim Kod As String = Nowy_Kod("BT-")
        Program.Form1()
        Try
            ' The source row goes into CDN_Demo, the database the library's connection is on, with
            ' the new name and description.
            Wykonaj_SQL("CDN_Demo", "INSERT INTO CDN.Towary (Twr_Kod, Twr_Nazwa, Twr_Opis, Twr_JM) VALUES (@p0, @p1, @p2, @p3)", Kod, "Nowa nazwa – zażółć", "Nowy opis", "SZT")
            ' The target row goes into CDN_Demo2 with the old name and no description; Nothing
            ' reaches the server as NULL.
            Wykonaj_SQL("CDN_Demo2", "INSERT INTO CDN.Towary (Twr_Kod, Twr_Nazwa, Twr_Opis, Twr_JM) VALUES (@p0, @p1, @p2, @p3)", Kod, "Stara nazwa", Nothing, "SZT")
            Program.Wykonaj(Sub()
                                Using k As New Okna
                                    ' Builds the UPDATE that copies Twr_Nazwa and Twr_Opis for
                                    ' this code from the connection's database into CDN_Demo2.
                                    Dim Sql As String = Polecenie_Aktualizacji("CDN_Demo2", "Twr_Kod", Kod, {"Twr_Nazwa", "Twr_Opis"})
                                    ' The call is given the target database and must report one
                                    ' updated row.
                                    Assert.Equal(1, Module_JK_Tabele.Tabela_WykonajPolecenie_Baza("CDN_Demo2", Sql, 0))
                                    ' Read back through the three-part name, still on the
                                    ' library's connection.
                                    Dim Wynik As DataTable = Module_JK_Tabele.Tabela_Select("Twr_Nazwa, Twr_Opis", "CDN_Demo2.CDN.Towary", "Twr_Kod = N'" & Kod & "'")
                                    ' The name with an en dash and Polish letters arrives
                                    ' unchanged.
                                    Assert.Equal("Nowa nazwa – zażółć", Wynik.Rows(0)("Twr_Nazwa"))
                                    Assert.Equal("Nowy opis", Wynik.Rows(0)("Twr_Opis"))
                                    ' The sample's own product of the same database keeps its older name.
                                    Assert.Equal("Kawa Arabica 1kg ziarno", Module_JK_Tabele.Tabela_Select("Twr_Nazwa", "CDN_Demo2.CDN.Towary", "Twr_Kod = 'KAWA-ARAB-1KG'").Rows(0)(0))
                                    Assert.Empty(k.Komunikaty)
                                End Using
                            End Sub)
        Finally
            ' Both inserts are undone in the Finally, each over its own connection, whatever the
            ' assertions did.
            Wykonaj_SQL("CDN_Demo", "DELETE FROM CDN.Towary WHERE Twr_Kod = @p0", Kod)
            Wykonaj_SQL("CDN_Demo2", "DELETE FROM CDN.Towary WHERE Twr_Kod = @p0", Kod)
        End Try
    End Sub

    ''' <summary>
    ''' A failing statement is reported through the library's error routing (with Form1's switches
    ''' a message window titled by the caller's description, with the server's error) and gives the
    ''' function's failure value; nothing is thrown to the caller.
    ''' </summary>
    <Fact>
    Public Sub Bledne_polecenie_jest_zgloszone_a_nie_rzucone()
        Program.Form1()
        Program.Wykonaj(Sub()
                            Using k As New Okna
                                ' A statement with a syntax error.
                                Dim Sql_Ceny As String = "Update CDN_Demo2.CDN.TwrCeny set  , TwC_Wartosc = 1"
                                ' The syntax error makes Tabela_WykonajPolecenie_Baza give 0
                                ' instead of a row count; the exception stays inside the library.
                                Assert.Equal(0, Module_JK_Tabele.Tabela_WykonajPolecenie_Baza("CDN_Demo2", Sql_Ceny, 0))
                                ' A missing table makes Tabela_WykonajPolecenie give -1.
                                Assert.Equal(-1, Module_JK_Tabele.Tabela_WykonajPolecenie("delete from JK_Brak_Tabeli where 1 = 1", False, 0))
                                ' A missing column in the condition still yields a table rather
                                ' than Nothing, with no rows.
                                Dim Pusta As DataTable = Module_JK_Tabele.Tabela_Select("Twr_Kod", "CDN.Towary", "Twr_Brak_Kolumny = 1")
                                Assert.Equal(0, Pusta.Rows.Count)

                                ' Each failure raised exactly one message window, in the order of
                                ' the calls.
                                Assert.Equal(3, k.Komunikaty.Count)
                                ' The title names the target database that was passed to the call.
                                Assert.Equal("Błąd wykonania polecenia w bazie CDN_Demo2", k.Tytuly(0))
                                Assert.Equal("Błąd wykonania polecenia SQL", k.Tytuly(1))
                                ' The select's title carries the table it read from.
                                Assert.Equal("Błąd odczytu danych (CDN.Towary)", k.Tytuly(2))
                                Assert.All(k.Komunikaty, Sub(m) Assert.False(String.IsNullOrWhiteSpace(m)))
                                ' The message text carries the server's error, which names the
                                ' missing object; the comparison ignores case.
                                Assert.Contains("JK_Brak_Tabeli", k.Komunikaty(1), StringComparison.OrdinalIgnoreCase)
                                Assert.Contains("Twr_Brak_Kolumny", k.Komunikaty(2), StringComparison.OrdinalIgnoreCase)
                                ' The connection stays usable after the errors.
                                Assert.Equal(1, Module_JK_Tabele.Tabela_Select("Twr_Kod", "CDN.Towary", "Twr_Kod = 'CUKIER-1KG'").Rows.Count)
                            End Using
                        End Sub)
    End Sub

    <Fact>
    Public Sub Ustal_Connection_Tag_True_z_ustawieniami_False_bez_serwera()
        Program.Form1()
        Program.Wykonaj(Sub()
                            ' A plain form receives in its Tag the outcome of each
                            ' Ustal_Connection call.
                            Dim Okno As New Form
                            Try
                                ' With the saved settings the connection succeeds, Tag becomes
                                ' True and the shared connection is on CDN_Demo.
                                Module_JK_Tabele.Ustal_Connection(Okno, False, "KB;KP", True)
                                Assert.True(CBool(Okno.Tag))
                                Assert.Equal("CDN_Demo", Module_JK_Tabele.Connection_Baza.Database)
                                ' Saves a server entry where no server answers, so the next call
                                ' cannot connect.
                                JK_Rejestry.Rejestr_Zapisz("Serwer", "127.0.0.1,1", False)
                                Module_JK_Tabele.Ustal_Connection(Okno, False, "KB;KP", True)
                                ' A failed connection shows up as Tag False; the call itself
                                ' returns normally.
                                Assert.False(CBool(Okno.Tag))
                            Finally
                                ' Restores the saved connection settings and reconnects, even
                                ' after a failed assertion, so later tests find the shared
                                ' connection working.
                                Program.Ustaw_Polaczenie()
                                Module_JK_Tabele.Ustal_Connection(Okno, False, "KB;KP", True)
                                Okno.Dispose()
                            End Try
                        End Sub)
    End Sub

    <Fact>
    Public Sub Funkcja_JK_EAN_x_po_Dodaj_Funkcje_SQL_JK_EANx()
        Program.Form1()
        Program.Wykonaj(Sub()
                            Using k As New Okna
                                ' Form1 has made it at the start (Sprawdz_Tabele); a second call finds it and does nothing.
                                Module_JK_Tabele.Dodaj_Funkcje_SQL_JK_EANx("")
                                ' The function exists as a scalar function (type FN) after the
                                ' second call.
                                Assert.Equal(1, Module_JK_Tabele.Tabela_Select("name", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_EAN_x]') AND type = N'FN'").Rows.Count)
                                ' The Eany column of Form1_Load.
                                Dim Eany As DataTable = Module_JK_Tabele.Tabela_Select("Twr_Kod, replace(dbo.JK_EAN_x(CDN.Towary.Twr_TwrId),';','; ') AS Eany", "CDN.Towary", "Twr_Kod IN ('KAWA-ARAB-1KG', 'CUKIER-1KG', 'TRANSPORT')", "Twr_Kod")
                                ' Rows come in Twr_Kod order. The function joins a product's EANs
                                ' with ';', which replace widens to '; '. A product without an EAN
                                ' yields "", which CStr accepts; a NULL there would throw.
                                Assert.Equal({"5905550001017", "5901234123457; 5905550002014", ""}, Eany.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Eany"))))
                                ' No message window was raised.
                                Assert.Empty(k.Komunikaty)
                            End Using
                        End Sub)
    End Sub

End Class
