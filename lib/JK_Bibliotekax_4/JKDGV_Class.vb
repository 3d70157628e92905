Imports System.Reflection

''' <summary>
''' Obsługa siatki danych: wypełnia DataGridView wynikiem SELECT &lt;Select kolumn&gt; AS &lt;Alias&gt; FROM &lt;Tabela&gt;
''' (Module_JK_Tabele.Tabela_Select) albo, dla DataSource_Type_Enum.Tabela_w_SQL, listą obiektów pokazaną jako tabela
''' z kolumną zaznaczenia. Filtruje wiersze tekstem z pola filtru (przyciski filtruj / kasuj filtr / odśwież, Enter
''' w polu, a przy zaznaczonym polu auto-szukania każda zmiana tekstu), ustawia nagłówki, widoczność, zawijanie
''' i wyrównanie kolumn oraz menu kontekstowe siatki (tylko odczyt danych, widoczność kolumn).
''' </summary>
Public Class JKDGV_Class

    ''' <summary>Skąd pochodzą wiersze.</summary>
    Public Enum DataSource_Type_Enum
        ''' <summary>Zapytanie do bazy: SELECT kolumn z Kolumny_Class FROM tabela.</summary>
        Zapytanie_SQL = 0
        ''' <summary>Lista obiektów (ostatni argument konstruktora) jako tabela danych: kolumna na każde publiczne pole/właściwość prostego typu, z kolumną zaznaczenia.</summary>
        Tabela_w_SQL = 1
    End Enum

    ''' <summary>Opis kolumn siatki.</summary>
    Public Class Kolumny_Class

        ''' <summary>
        ''' Public fields are set by the caller before AddNew; the Friend settings are set only
        ''' through Zmien_Parametry_Kolumny.
        ''' </summary>
        Public Class Kolumna_Class
            Public Enum SQL_DataColumn_Typ_Danych_Enum
                ''' <summary>Kolumna jest przeszukiwana filtrem jako tekst, także gdy dane nie są tekstem.</summary>
                Tekst
            End Enum

            ''' <summary>Wyrażenie SQL kolumny (puste: sam alias).</summary>
            Public SQL_DataColumn_Select As String = ""
            ''' <summary>Alias kolumny w zapytaniu = nazwa kolumny siatki.</summary>
            Public SQL_DataColumn_Alias As String = ""
            Public DGV_ColumnHeaderText As String = ""
            ''' <summary>
            ''' The default is False, so in query mode a described column stays hidden unless this
            ''' is set, because Naloz_Na_Kolumne always copies it to Visible.
            ''' </summary>
            Public DGV_DomyslnieWidoczna As Boolean
            ''' <summary>
            ''' Naloz_Na_Kolumne always copies this, and Ustaw_Wysokosc_Wierszy sizes rows only from
            ''' visible columns that wrap.
            ''' </summary>
            Public DGV_WrapMode As Boolean
            Public DGV_CellAlignment As DataGridViewContentAlignment = DataGridViewContentAlignment.NotSet
            Public DGV_TylkoDoOdczytu As Boolean

            ''' <summary>
            ''' A Nothing value in these nullable settings means the grid column keeps its own
            ''' value.
            ''' </summary>
            Friend Typ_Danych As SQL_DataColumn_Typ_Danych_Enum?
            Friend Szerokosc As Integer?
            Friend Format As String
            Friend Kolejnosc As Integer?
            ''' <summary>
            ''' Marks a column whose values Pokaz_Sumy adds up in the label under the grid.
            ''' </summary>
            Friend Sumuj As Boolean
            Friend Kolor_Tla As Color?
        End Class

        ''' <summary>
        ''' The order of Lista is the column order of the SELECT that Tabela_Z_Bazy builds and the
        ''' order of the sums in Pokaz_Sumy.
        ''' </summary>
        Friend ReadOnly Lista As New List(Of Kolumna_Class)

        Public Sub AddNew(ByVal Kolumna As Kolumna_Class)
            ' Duplicates are not checked; Oddaj returns the first entry with a matching alias.
            Lista.Add(Kolumna)
        End Sub

        Friend Function Oddaj(ByVal Nazwa As String) As Kolumna_Class
            ' Matching ignores case, so "nazwa" finds the alias "Nazwa"; the result is Nothing
            ' when no alias matches.
            Return Lista.Find(Function(k) String.Equals(k.SQL_DataColumn_Alias, Nazwa, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Zmienia ustawienia kolumny Nazwa_Kolumny (alias albo nazwa pola obiektu listy); Nothing zostawia ustawienie bez zmian.
        ''' Zmiany są zapamiętane (obowiązują też po odświeżeniu siatki) i od razu nałożone na kolumnę siatki, jeśli już jest.
        ''' </summary>
        Public Sub Zmien_Parametry_Kolumny(ByVal DGV As DataGridView, ByVal Nazwa_Kolumny As String,
                                           Optional ByVal TylkoDoOdczytu As Boolean? = Nothing,
                                           Optional ByVal Naglowek As String = Nothing,
                                           Optional ByVal WrapMode As Boolean? = Nothing,
                                           Optional ByVal Widoczna As Boolean? = Nothing,
                                           Optional ByVal Wyrownanie As DataGridViewContentAlignment? = Nothing,
                                           Optional ByVal Szerokosc As Integer? = Nothing,
                                           Optional ByVal Format As String = Nothing,
                                           Optional ByVal Sumuj As Boolean? = Nothing,
                                           Optional ByVal Kolejnosc As Integer? = Nothing,
                                           Optional ByVal Typ_Danych As Kolumna_Class.SQL_DataColumn_Typ_Danych_Enum? = Nothing)
            Dim k As Kolumna_Class = Oddaj(Nazwa_Kolumny)
            If k Is Nothing Then
                ' kolumna, której nie opisano (np. pole obiektu listy): zaczyna od tego, jak ją widać w siatce
                Dim c As DataGridViewColumn = If(DGV Is Nothing, Nothing, Kolumna_Siatki(DGV, Nazwa_Kolumny))
                ' The entry starts visible, so setting only one option on an undescribed column
                ' does not hide it.
                k = New Kolumna_Class With {.SQL_DataColumn_Alias = Nazwa_Kolumny, .DGV_DomyslnieWidoczna = True}
                If c IsNot Nothing Then
                    k.DGV_ColumnHeaderText = c.HeaderText
                    k.DGV_DomyslnieWidoczna = c.Visible
                End If
                ' The entry stays in Lista, so in query mode the next reload puts the column into
                ' the SELECT with its alias as the expression.
                Lista.Add(k)
            End If
            If TylkoDoOdczytu.HasValue Then k.DGV_TylkoDoOdczytu = TylkoDoOdczytu.Value
            If Naglowek IsNot Nothing Then k.DGV_ColumnHeaderText = Naglowek
            If WrapMode.HasValue Then k.DGV_WrapMode = WrapMode.Value
            If Widoczna.HasValue Then k.DGV_DomyslnieWidoczna = Widoczna.Value
            If Wyrownanie.HasValue Then k.DGV_CellAlignment = Wyrownanie.Value
            If Szerokosc.HasValue Then k.Szerokosc = Szerokosc
            If Format IsNot Nothing Then k.Format = Format
            If Sumuj.HasValue Then k.Sumuj = Sumuj.Value
            If Kolejnosc.HasValue Then k.Kolejnosc = Kolejnosc
            If Typ_Danych.HasValue Then k.Typ_Danych = Typ_Danych
            ' Settings are applied at once when the grid already has the column, and Ustaw_Kolumny
            ' applies them again after each reload.
            If DGV IsNot Nothing Then
                Dim c As DataGridViewColumn = Kolumna_Siatki(DGV, Nazwa_Kolumny)
                If c IsNot Nothing Then Naloz_Na_Kolumne(c, k)
            End If
        End Sub

        ''' <summary>
        ''' A column is found by Name or by DataPropertyName, ignoring case; the first match wins
        ''' and Nothing means none.
        ''' </summary>
        Friend Shared Function Kolumna_Siatki(ByVal DGV As DataGridView, ByVal Nazwa As String) As DataGridViewColumn
            For Each c As DataGridViewColumn In DGV.Columns
                If String.Equals(c.Name, Nazwa, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(c.DataPropertyName, Nazwa, StringComparison.OrdinalIgnoreCase) Then Return c
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Visible, ReadOnly and WrapMode are always overwritten; the header is overwritten only
        ''' when non-empty, and the other settings only when set.
        ''' </summary>
        Friend Shared Sub Naloz_Na_Kolumne(ByVal c As DataGridViewColumn, ByVal k As Kolumna_Class)
            If (k.DGV_ColumnHeaderText & "") <> "" Then c.HeaderText = k.DGV_ColumnHeaderText
            c.Visible = k.DGV_DomyslnieWidoczna
            c.ReadOnly = k.DGV_TylkoDoOdczytu
            ' False gives TriState.False, not NotSet, so a column does not wrap even if the grid
            ' default does.
            c.DefaultCellStyle.WrapMode = If(k.DGV_WrapMode, DataGridViewTriState.True, DataGridViewTriState.False)
            If k.DGV_CellAlignment <> DataGridViewContentAlignment.NotSet Then c.DefaultCellStyle.Alignment = k.DGV_CellAlignment
            If k.Szerokosc.HasValue Then c.Width = k.Szerokosc.Value
            If k.Format IsNot Nothing Then c.DefaultCellStyle.Format = k.Format
            ' The position is capped at the last index; with 5 columns, Kolejnosc 9 gives
            ' DisplayIndex 4.
            If k.Kolejnosc.HasValue Then c.DisplayIndex = Math.Min(k.Kolejnosc.Value, c.DataGridView.Columns.Count - 1)
            If k.Kolor_Tla.HasValue Then c.DefaultCellStyle.BackColor = k.Kolor_Tla.Value
        End Sub

    End Class

    ''' <summary>Zaznaczony wiersz listy: Column_ID_AutoIncrement_Value to jego indeks na liście źródłowej.</summary>
    Public Class Wiersz_Zaznaczony
        Public Column_ID_AutoIncrement_Value As Integer
    End Class

    ''' <summary>
    ''' Names of the two extra columns in list mode: the check box, and the row's index in _Lista,
    ''' which links each grid row to its object after sorting and filtering.
    ''' </summary>
    Friend Const Kolumna_Zaznacz As String = "JKDGV_Zaznacz"
    Friend Const Kolumna_ID As String = "JKDGV_ID"

    ''' <summary>
    ''' WithEvents fields pick up their Handles methods when they are assigned in the constructor; a
    ''' field left Nothing raises no events.
    ''' </summary>
    Private WithEvents DGV As DataGridView
    Private ReadOnly Kolumny As Kolumny_Class
    Private WithEvents CheckBox_Edycja As CheckBox
    Private WithEvents Button_Filtruj As Button
    Private WithEvents Button_Filtruj_Kasuj As Button
    Private WithEvents TextBox_Filtr As TextBox
    ''' <summary>
    ''' This check box is only read in TextChanged, so it needs no event hookup.
    ''' </summary>
    Private ReadOnly CheckBox_AutoSzukanie As CheckBox
    Private WithEvents Button_Odswiez As Button
    Private ReadOnly _Typ As DataSource_Type_Enum
    Private ReadOnly _Tabela_Z As String
    Private ReadOnly _Warunek As String
    Private ReadOnly _Sortuj As String
    Private ReadOnly _Opcja As Boolean
    Private ReadOnly _Ile_Wierszy As Integer
    ''' <summary>
    ''' Ustaw_Liste sets _Lista, _Typ_Elementu and _Czlonkowie together; _Czlonkowie lists the
    ''' members shown as columns in list mode.
    ''' </summary>
    Private _Lista As IList
    Private _Typ_Elementu As Type
    ''' <summary>
    ''' Keyed by member name, ignoring case; when two public members differ only in case, only the
    ''' first one returned by GetMembers is kept.
    ''' </summary>
    Private ReadOnly _Czlonkowie As New Dictionary(Of String, MemberInfo)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' WithEvents moves the ColumnChanged handler to each new table assigned in Odswiez_DGV.
    ''' </summary>
    Private WithEvents _Dane As DataTable
    ''' <summary>
    ''' The grid is bound to this view, and sorting, the filter and the sums all work on it.
    ''' </summary>
    Private _Widok As DataView
    Private ReadOnly _Kontrolki_Po_Zaznaczeniu As New List(Of Control)
    Private ReadOnly Menu As New ContextMenuStrip
    ''' <summary>
    ''' The menu item is checked when the grid is read-only; CheckOnClick flips it and raises
    ''' CheckedChanged.
    ''' </summary>
    Private WithEvents TSMI_Tylko_Odczyt As New ToolStripMenuItem("Tylko odczyt danych") With {.Name = "TSMI_Tylko_Odczyt", .CheckOnClick = True}
    Private ReadOnly TSMI_Kolumny As New ToolStripMenuItem("Kolumny") With {.Name = "TSMI_Kolumny"}
    ''' <summary>
    ''' The label is created on first need by Pokaz_Sumy and then reused.
    ''' </summary>
    Private Label_Sumy As Label
    ''' <summary>
    ''' Once set by WierszSumowania_Ukryj it is never cleared, so the sums stay hidden for the life
    ''' of this object.
    ''' </summary>
    Private _Sumy_Ukryte As Boolean

    ''' <summary>
    ''' Wiąże siatkę z danymi i kontrolkami. Argumenty podawane przez wszystkie wywołania jako Nothing (10-14, 16, 22)
    ''' nie są używane. Czy_Zaladuj_Dane: od razu wczytuje dane. Tabela/Warunek: FROM i WHERE zapytania; Sortuj: kolumna
    ''' (alias), po której siatka jest posortowana; Opcja i Ile_Wierszy (-1 = wszystkie) idą do Tabela_Select.
    ''' </summary>
    Public Sub New(ByVal DGV As DataGridView, ByVal Kolumny As Kolumny_Class,
                   Optional ByVal CheckBox_Edycja As CheckBox = Nothing,
                   Optional ByVal Button_Filtruj As Button = Nothing,
                   Optional ByVal Button_Filtruj_Kasuj As Button = Nothing,
                   Optional ByVal TextBox_Filtr As TextBox = Nothing,
                   Optional ByVal CheckBox_AutoSzukanie As CheckBox = Nothing,
                   Optional ByVal Button_Odswiez As Button = Nothing,
                   Optional ByVal Czy_Zaladuj_Dane As Boolean = True,
                   Optional ByVal Nieuzywany_10 As Object = Nothing,
                   Optional ByVal Nieuzywany_11 As Object = Nothing,
                   Optional ByVal Nieuzywany_12 As Object = Nothing,
                   Optional ByVal Nieuzywany_13 As Object = Nothing,
                   Optional ByVal Nieuzywany_14 As Object = Nothing,
                   Optional ByVal DataSource_Type As DataSource_Type_Enum = DataSource_Type_Enum.Zapytanie_SQL,
                   Optional ByVal Nieuzywany_16 As Object = Nothing,
                   Optional ByVal Tabela As String = "",
                   Optional ByVal Warunek As String = "",
                   Optional ByVal Sortuj As String = "",
                   Optional ByVal Opcja As Boolean = False,
                   Optional ByVal Ile_Wierszy As Integer = -1,
                   Optional ByVal Nieuzywany_22 As Object = Nothing,
                   Optional ByVal Lista As Object = Nothing)
        Me.DGV = DGV
        ' With Nothing the grid gets an empty description, so in query mode Tabela_Z_Bazy returns
        ' an empty table.
        Me.Kolumny = If(Kolumny, New Kolumny_Class)
        Me.CheckBox_Edycja = CheckBox_Edycja
        Me.Button_Filtruj = Button_Filtruj
        Me.Button_Filtruj_Kasuj = Button_Filtruj_Kasuj
        Me.TextBox_Filtr = TextBox_Filtr
        Me.CheckBox_AutoSzukanie = CheckBox_AutoSzukanie
        Me.Button_Odswiez = Button_Odswiez
        _Typ = DataSource_Type
        ' Appending "" turns a Nothing argument into an empty string, so the later Trim calls do
        ' not meet Nothing.
        _Tabela_Z = Tabela & ""
        _Warunek = Warunek & ""
        _Sortuj = Sortuj & ""
        _Opcja = Opcja
        _Ile_Wierszy = Ile_Wierszy
        ' The list must be read before any loading, because Tabela_Z_Listy builds columns from
        ' _Czlonkowie.
        Ustaw_Liste(Lista)

        ' The menu check starts from the grid's current mode; a grid that only allows programmatic
        ' editing counts as read-only.
        TSMI_Tylko_Odczyt.Checked = DGV.ReadOnly OrElse DGV.EditMode = DataGridViewEditMode.EditProgrammatically
        Menu.Items.Add(TSMI_Tylko_Odczyt)
        Menu.Items.Add(TSMI_Kolumny)
        ' The Kolumny submenu is built again each time the menu opens (Menu_Opening).
        AddHandler Menu.Opening, AddressOf Menu_Opening
        DGV.ContextMenuStrip = Menu
        ' The grid's edit mode is brought into line with the check box, overriding the state the
        ' menu check started from.
        If CheckBox_Edycja IsNot Nothing Then Ustaw_Edycje(CheckBox_Edycja.Checked)

        ' With Czy_Zaladuj_Dane False nothing is bound until the first Odswiez_DGV call, and until
        ' then the filter and sums do nothing.
        If Czy_Zaladuj_Dane Then Odswiez_DGV(True, Nothing, False)
    End Sub

    Private Sub Ustaw_Liste(ByVal Lista As Object)
        ' An object that is not an IList becomes Nothing, and list mode then shows only the
        ' check-box and ID columns with no rows.
        _Lista = TryCast(Lista, IList)
        _Czlonkowie.Clear()
        _Typ_Elementu = Nothing
        If _Lista Is Nothing Then Exit Sub
        Dim t As Type = _Lista.GetType()
        ' For List(Of T) the element type is T; otherwise it is the runtime type of the first
        ' element, and an empty non-generic list gives no members.
        If t.IsGenericType AndAlso t.GetGenericArguments().Length = 1 Then
            _Typ_Elementu = t.GetGenericArguments()(0)
        ElseIf _Lista.Count > 0 AndAlso _Lista(0) IsNot Nothing Then
            _Typ_Elementu = _Lista(0).GetType()
        End If
        If _Typ_Elementu Is Nothing Then Exit Sub
        ' Only public instance fields and readable properties pass Typ_Czlonka, and Czy_Prosty
        ' keeps only simple types.
        For Each m As MemberInfo In _Typ_Elementu.GetMembers(BindingFlags.Public Or BindingFlags.Instance)
            Dim typ As Type = Typ_Czlonka(m)
            If typ IsNot Nothing AndAlso Czy_Prosty(typ) AndAlso Not _Czlonkowie.ContainsKey(m.Name) Then _Czlonkowie.Add(m.Name, m)
        Next
    End Sub

    Private Shared Function Typ_Czlonka(ByVal m As MemberInfo) As Type
        If TypeOf m Is FieldInfo Then Return CType(m, FieldInfo).FieldType
        Dim p As PropertyInfo = TryCast(m, PropertyInfo)
        ' Indexed and write-only properties give Nothing, so they never become columns.
        If p IsNot Nothing AndAlso p.CanRead AndAlso p.GetIndexParameters().Length = 0 Then Return p.PropertyType
        Return Nothing
    End Function

    Private Shared Function Czy_Prosty(ByVal t As Type) As Boolean
        ' A nullable type is judged by its underlying type, so Integer? and Date? pass, while a
        ' class or structure such as Guid does not.
        t = If(Nullable.GetUnderlyingType(t), t)
        Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date)
    End Function

    ''' <summary>
    ''' Wczytuje dane na nowo (Czy_Przeladuj) albo tylko nakłada filtr i ustawienia kolumn. Nowe_Dane: nowa lista
    ''' źródłowa (Nothing: ta sama). Czy_Zachowac_Zaznaczenia: zaznaczone wiersze listy zostają zaznaczone.
    ''' </summary>
    Public Sub Odswiez_DGV(Optional ByVal Czy_Przeladuj As Boolean = True, Optional ByVal Nowe_Dane As Object = Nothing, Optional ByVal Czy_Zachowac_Zaznaczenia As Boolean = False)
        ' A new list replaces the element type and members before the table is rebuilt.
        If Nowe_Dane IsNot Nothing Then Ustaw_Liste(Nowe_Dane)
        ' When no table exists yet, data is loaded even if Czy_Przeladuj is False.
        If Czy_Przeladuj OrElse _Dane Is Nothing Then
            Dim zaznaczone As New HashSet(Of Integer)
            ' Checked positions are read from the old table before it is replaced; they are list
            ' indices, so with a new list the same positions come back checked.
            If Czy_Zachowac_Zaznaczenia Then zaznaczone.UnionWith(GetChecked_Dictionary().Keys)
            _Dane = If(_Typ = DataSource_Type_Enum.Tabela_w_SQL, Tabela_Z_Listy(zaznaczone), Tabela_Z_Bazy())
            _Widok = New DataView(_Dane)
            ' The view is sorted only when the alias is a column of the table; a "]" in the name
            ' is escaped, so "A]B" becomes "[A\]B]".
            If _Sortuj.Trim <> "" AndAlso _Dane.Columns.Contains(_Sortuj.Trim) Then _Widok.Sort = "[" & Nazwa_W_Wyrazeniu(_Sortuj.Trim) & "]"
            DGV.AutoGenerateColumns = True
            DGV.DataSource = _Widok
            ' Column settings are applied after binding, because the columns are generated from
            ' the table when DataSource is set.
            Ustaw_Kolumny()
        End If
        ' The filter, row heights, sums and dependent controls are refreshed on every call, with
        ' or without a reload.
        Filtruj()
        Odswiez_Po_Zaznaczeniu()
    End Sub

    Private Function Tabela_Z_Bazy() As DataTable
        ' With no table name or no described columns the grid is bound to an empty table.
        If _Tabela_Z.Trim = "" OrElse Kolumny.Lista.Count = 0 Then Return New DataTable
        Dim kolumny_sql As New List(Of String)
        For Each k As Kolumny_Class.Kolumna_Class In Kolumny.Lista
            ' With an empty expression the alias is the expression: "Nazwa" gives "Nazwa AS
            ' Nazwa", and a subquery "SELECT MAX(x) FROM y" gives "(SELECT MAX(x) FROM y) AS
            ' Alias".
            Dim wyr As String = If((k.SQL_DataColumn_Select & "").Trim = "", k.SQL_DataColumn_Alias, k.SQL_DataColumn_Select.Trim)
            If wyr.StartsWith("SELECT ", StringComparison.OrdinalIgnoreCase) Then wyr = "(" & wyr & ")"
            kolumny_sql.Add(wyr & " AS " & k.SQL_DataColumn_Alias)
        Next
        Return Module_JK_Tabele.Tabela_Select(String.Join(", ", kolumny_sql), _Tabela_Z, _Warunek, "", _Opcja, _Ile_Wierszy)
    End Function

    Private Function Tabela_Z_Listy(ByVal Zaznaczone As HashSet(Of Integer)) As DataTable
        Dim t As New DataTable
        ' The check box and ID columns come first in the table, before the member columns.
        t.Columns.Add(Kolumna_Zaznacz, GetType(Boolean))
        t.Columns.Add(Kolumna_ID, GetType(Integer))
        For Each m As MemberInfo In _Czlonkowie.Values
            Dim typ As Type = Typ_Czlonka(m)
            typ = If(Nullable.GetUnderlyingType(typ), typ)
            ' Enum members become text columns, matching the ToString values written below.
            t.Columns.Add(m.Name, If(typ.IsEnum, GetType(String), typ))
        Next
        If _Lista IsNot Nothing Then
            For i As Integer = 0 To _Lista.Count - 1
                Dim r As DataRow = t.NewRow()
                ' A row is checked when its list index was checked before the rebuild.
                r(Kolumna_Zaznacz) = Zaznaczone.Contains(i)
                r(Kolumna_ID) = i
                Dim o As Object = _Lista(i)
                If o IsNot Nothing Then
                    For Each m As MemberInfo In _Czlonkowie.Values
                        Dim v As Object = Wartosc_Czlonka(m, o)
                        If v IsNot Nothing AndAlso v.GetType().IsEnum Then v = v.ToString()
                        ' Nothing is stored as DBNull, which DataRow needs for a missing value.
                        r(m.Name) = If(v, DBNull.Value)
                    Next
                End If
                t.Rows.Add(r)
            Next
        End If
        ' Rows start Unchanged; t is a local table, so _Dane_ColumnChanged, which follows only
        ' _Dane, does not copy these values back while the table is filled.
        t.AcceptChanges()
        Return t
    End Function

    Private Shared Function Wartosc_Czlonka(ByVal m As MemberInfo, ByVal o As Object) As Object
        If TypeOf m Is FieldInfo Then Return CType(m, FieldInfo).GetValue(o)
        Return CType(m, PropertyInfo).GetValue(o, Nothing)
    End Function

    ''' <summary>Zmiana w siatce listy trafia do obiektu listy (pola i właściwości z zapisem).</summary>
    Private Sub _Dane_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs) Handles _Dane.ColumnChanged
        ' The check box and ID columns belong only to the table and have no member on the object.
        If _Lista Is Nothing OrElse e.Column.ColumnName = Kolumna_Zaznacz OrElse e.Column.ColumnName = Kolumna_ID Then Exit Sub
        Dim m As MemberInfo = Nothing
        If Not _Czlonkowie.TryGetValue(e.Column.ColumnName, m) Then Exit Sub
        Dim typ As Type = Typ_Czlonka(m)
        ' Enum values are shown as text, so a change to them is not written back.
        If If(Nullable.GetUnderlyingType(typ), typ).IsEnum Then Exit Sub
        ' The ID column gives the list index, so the right object is changed whatever the sort or
        ' filter.
        Dim o As Object = _Lista(CInt(e.Row(Kolumna_ID)))
        If o Is Nothing Then Exit Sub
        Dim v As Object = If(IsDBNull(e.ProposedValue), Nothing, e.ProposedValue)
        If TypeOf m Is FieldInfo Then
            CType(m, FieldInfo).SetValue(o, v)
        ElseIf CType(m, PropertyInfo).CanWrite Then
            CType(m, PropertyInfo).SetValue(o, v, Nothing)
        End If
    End Sub

    Private Sub Ustaw_Kolumny()
        ' In query mode a column without a description is hidden.
        If _Typ = DataSource_Type_Enum.Zapytanie_SQL Then
            ' kolumny zapytania: widoczne tylko te oznaczone DGV_DomyslnieWidoczna
            For Each c As DataGridViewColumn In DGV.Columns
                Dim k As Kolumny_Class.Kolumna_Class = Kolumny.Oddaj(c.DataPropertyName)
                If k IsNot Nothing Then Kolumny_Class.Naloz_Na_Kolumne(c, k) Else c.Visible = False
            Next
        Else
            ' In list mode columns are visible by default; the ID column is always hidden and the
            ' check box always comes first.
            For Each c As DataGridViewColumn In DGV.Columns
                If c.DataPropertyName = Kolumna_ID Then
                    c.Visible = False
                ElseIf c.DataPropertyName = Kolumna_Zaznacz Then
                    c.HeaderText = "Zaznacz"
                    c.ReadOnly = True ' przełączane kliknięciem (DGV_CellClick), także gdy siatka nie jest w edycji
                    c.DisplayIndex = 0
                Else
                    Dim k As Kolumny_Class.Kolumna_Class = Kolumny.Oddaj(c.DataPropertyName)
                    If k IsNot Nothing Then Kolumny_Class.Naloz_Na_Kolumne(c, k)
                End If
            Next
        End If
        ' Sums are refreshed after each change of column settings.
        Pokaz_Sumy()
    End Sub

    ''' <summary>
    ''' Wiersz ma wysokość wiersza tekstu (nie mniej niż wzorzec siatki), a gdy widoczna kolumna z zawijaniem ma tekst
    ''' w kilku liniach (np. kod CHAR(13) EAN CHAR(13) nr katalogowy albo długa nazwa), wysokość wszystkich jego linii.
    ''' </summary>
    Private Sub Ustaw_Wysokosc_Wierszy()
        ' Heights are set by hand only when the grid does not size rows itself.
        If DGV.AutoSizeRowsMode <> DataGridViewAutoSizeRowsMode.None Then Exit Sub
        ' The minimum is the larger of the template height and the font height plus 8; a template
        ' of 22 and a font of 15 give 23.
        Dim minimum As Integer = Math.Max(DGV.RowTemplate.Height, DGV.Font.Height + 8)
        DGV.RowTemplate.Height = minimum ' niższy wiersz nie pokazuje tekstu (Mono)
        Dim zawijane As New List(Of DataGridViewColumn)
        For Each c As DataGridViewColumn In DGV.Columns
            If c.Visible AndAlso c.DefaultCellStyle.WrapMode = DataGridViewTriState.True Then zawijane.Add(c)
        Next
        For Each r As DataGridViewRow In DGV.Rows
            Dim wysokosc As Integer = minimum
            For Each c As DataGridViewColumn In zawijane
                ' Line breaks are turned into LF and trailing ones removed, so "A" CR LF "B" CR LF
                ' is measured as two lines.
                Dim tekst As String = (r.Cells(c.Index).Value & "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).TrimEnd(CChar(vbLf))
                If tekst = "" Then Continue For
                ' Text is measured at the column width minus 6, but no narrower than 10 pixels.
                Dim rozmiar As Size = TextRenderer.MeasureText(tekst, DGV.Font, New Size(Math.Max(10, c.Width - 6), Integer.MaxValue), TextFormatFlags.WordBreak)
                wysokosc = Math.Max(wysokosc, rozmiar.Height + 8)
            Next
            ' A height is set only when it differs, so rows that are already right are not
            ' changed.
            If r.Height <> wysokosc Then r.Height = wysokosc
        Next
    End Sub

    Private Sub DGV_Sorted(sender As Object, e As EventArgs) Handles DGV.Sorted
        ' Rows get their heights again after each sort.
        Ustaw_Wysokosc_Wierszy()
    End Sub

#Region "Filtr"

    ''' <summary>Nakłada na widok filtr z pola filtru.</summary>
    Private Sub Filtruj()
        If _Widok Is Nothing Then Exit Sub
        Dim kolumny As New List(Of DataColumn)
        For Each c As DataGridViewColumn In DGV.Columns
            ' Only visible bound columns take part, not the check box; hiding a column in the menu
            ' also removes it from the search.
            If Not c.Visible OrElse c.DataPropertyName = "" OrElse c.DataPropertyName = Kolumna_Zaznacz OrElse Not _Dane.Columns.Contains(c.DataPropertyName) Then Continue For
            kolumny.Add(_Dane.Columns(c.DataPropertyName))
        Next
        _Widok.RowFilter = Filtr_Na_Wyrazenie(If(TextBox_Filtr Is Nothing, "", TextBox_Filtr.Text), kolumny)
        Ustaw_Wysokosc_Wierszy() ' wiersze siatki powstały na nowo
        Pokaz_Sumy()
    End Sub

    ''' <summary>
    ''' Wyrażenie filtru widoku: każde słowo tekstu (rozdzielone spacjami) musi wystąpić w którejś z kolumn
    ''' (LIKE '%słowo%', bez rozróżniania wielkości liter). Apostrof jest podwojony, a *, %, [ i ] są znakami,
    ''' nie wzorcem. Kolumna nietekstowa jest porównywana jako tekst (Convert). Pusty tekst: bez filtru.
    ''' </summary>
    Friend Function Filtr_Na_Wyrazenie(ByVal Tekst As String, ByVal Kolumny_Filtru As IEnumerable(Of DataColumn)) As String
        ' Runs of spaces, tabs and line breaks make no empty words; "ab  cd" gives two words.
        Dim slowa() As String = (Tekst & "").Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        ' An empty string clears the view's filter, so no text or no columns shows every row.
        If slowa.Length = 0 OrElse Not Kolumny_Filtru.Any() Then Return ""
        Dim warunki As New List(Of String)
        For Each slowo As String In slowa
            Dim wzorzec As String = "'%" & Znaki_Wzorca(slowo) & "%'"
            Dim lub As New List(Of String)
            For Each c As DataColumn In Kolumny_Filtru
                Dim nazwa As String = "[" & Nazwa_W_Wyrazeniu(c.ColumnName) & "]"
                ' Non-text columns are converted to text, so the number 125 matches the word "12".
                If c.DataType IsNot GetType(String) Then nazwa = "Convert(" & nazwa & ", 'System.String')"
                lub.Add(nazwa & " LIKE " & wzorzec)
            Next
            ' Words are joined with AND and columns with OR; "ab c" over Nazwa and Ilosc gives
            ' ([Nazwa] LIKE '%ab%' OR Convert([Ilosc], 'System.String') LIKE '%ab%') AND the same
            ' test for c.
            warunki.Add("(" & String.Join(" OR ", lub) & ")")
        Next
        Return String.Join(" AND ", warunki)
    End Function

    Private Shared Function Znaki_Wzorca(ByVal s As String) As String
        Dim b As New System.Text.StringBuilder
        For Each ch As Char In s
            Select Case ch
                Case "'"c : b.Append("''")
                ' Wrapping a character in brackets makes it literal, so "50%" becomes "50[%]".
                Case "*"c, "%"c, "["c, "]"c : b.Append("[").Append(ch).Append("]")
                Case Else : b.Append(ch)
            End Select
        Next
        Return b.ToString()
    End Function

    Private Shared Function Nazwa_W_Wyrazeniu(ByVal s As String) As String
        ' The backslash is doubled first, so the escape added before "]" is not doubled again.
        Return s.Replace("\", "\\").Replace("]", "\]")
    End Function

    Private Sub Button_Filtruj_Click(sender As Object, e As EventArgs) Handles Button_Filtruj.Click
        Filtruj()
    End Sub

    Private Sub Button_Filtruj_Kasuj_Click(sender As Object, e As EventArgs) Handles Button_Filtruj_Kasuj.Click
        ' Clearing the text already filters through TextChanged when auto-search is on; the call
        ' below also covers the case without it.
        If TextBox_Filtr IsNot Nothing Then TextBox_Filtr.Text = ""
        Filtruj()
    End Sub

    Private Sub Button_Odswiez_Click(sender As Object, e As EventArgs) Handles Button_Odswiez.Click
        ' A refresh by button reloads the data and keeps the checked rows.
        Odswiez_DGV(True, Nothing, True)
    End Sub

    Private Sub TextBox_Filtr_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox_Filtr.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' The Enter key press is suppressed after filtering starts, so it is not passed on to
            ' the text box.
            e.SuppressKeyPress = True
            Filtruj()
        End If
    End Sub

    Private Sub TextBox_Filtr_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Filtr.TextChanged
        If CheckBox_AutoSzukanie IsNot Nothing AndAlso CheckBox_AutoSzukanie.Checked Then Filtruj()
    End Sub

#End Region

#Region "Zaznaczanie wierszy listy"

    ''' <summary>Zaznaczone wiersze listy (także ukryte filtrem): klucz i Column_ID_AutoIncrement_Value to indeks na liście.</summary>
    Public Function GetChecked_Dictionary() As Dictionary(Of Integer, Wiersz_Zaznaczony)
        Dim wynik As New Dictionary(Of Integer, Wiersz_Zaznaczony)
        ' In query mode the table has no check-box column, so the result is always empty.
        If _Dane Is Nothing OrElse Not _Dane.Columns.Contains(Kolumna_Zaznacz) Then Return wynik
        ' Rows come from the table, not the view, so rows hidden by the filter still count.
        For Each r As DataRow In _Dane.Rows
            If r.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(r(Kolumna_Zaznacz)) AndAlso CBool(r(Kolumna_Zaznacz)) Then
                Dim id As Integer = CInt(r(Kolumna_ID))
                wynik(id) = New Wiersz_Zaznaczony With {.Column_ID_AutoIncrement_Value = id}
            End If
        Next
        Return wynik
    End Function

    ''' <summary>Kontrolka jest włączona tylko wtedy, gdy jakiś wiersz jest zaznaczony.</summary>
    Public Sub Dodaj_Control_Do_EnabledAfterCheck(ByVal Kontrolka As Control)
        If Kontrolka Is Nothing Then Exit Sub
        ' The control is not checked for duplicates and is enabled or disabled at once from the
        ' current checks.
        _Kontrolki_Po_Zaznaczeniu.Add(Kontrolka)
        Odswiez_Po_Zaznaczeniu()
    End Sub

    Private Sub Odswiez_Po_Zaznaczeniu()
        Dim jest As Boolean = GetChecked_Dictionary().Count > 0
        For Each c As Control In _Kontrolki_Po_Zaznaczeniu
            ' Every registered control is enabled only while at least one row is checked.
            c.Enabled = jest
        Next
    End Sub

    Private Sub DGV_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellClick
        ' Clicks on headers, where the index is -1, are ignored.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        If DGV.Columns(e.ColumnIndex).DataPropertyName <> Kolumna_Zaznacz Then Exit Sub
        Dim w As DataRowView = TryCast(DGV.Rows(e.RowIndex).DataBoundItem, DataRowView)
        If w Is Nothing Then Exit Sub
        ' DBNull counts as unchecked, so the first click on it stores True.
        w.Row(Kolumna_Zaznacz) = Not (Not IsDBNull(w.Row(Kolumna_Zaznacz)) AndAlso CBool(w.Row(Kolumna_Zaznacz)))
        ' The row is redrawn at once, because the value was changed in the data row rather than
        ' through the cell editor.
        DGV.InvalidateRow(e.RowIndex)
        Odswiez_Po_Zaznaczeniu()
    End Sub

#End Region

#Region "Menu siatki, edycja, wiersz sum"

    ''' <summary>Chowa w menu siatki pozycję "Tylko odczyt danych" (siatka zostaje w obecnym trybie).</summary>
    Public Sub Ukryj_Menu_Tylko_Odczyt_Danych()
        TSMI_Tylko_Odczyt.Visible = False
    End Sub

    Private Sub Menu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs)
        ' The submenu is rebuilt so it shows the current columns, headers and visibility.
        TSMI_Kolumny.DropDownItems.Clear()
        For Each c As DataGridViewColumn In DGV.Columns
            If c.DataPropertyName = Kolumna_ID OrElse c.DataPropertyName = Kolumna_Zaznacz Then Continue For
            ' Each handler keeps its own column through this local, not the loop variable.
            Dim kol As DataGridViewColumn = c
            Dim it As New ToolStripMenuItem(c.HeaderText) With {.Checked = c.Visible, .CheckOnClick = True}
            AddHandler it.CheckedChanged, Sub()
                                              kol.Visible = it.Checked
                                              ' Filtering again brings the search columns, row
                                              ' heights and sums into line with the new
                                              ' visibility.
                                              Filtruj()
                                          End Sub
            TSMI_Kolumny.DropDownItems.Add(it)
        Next
    End Sub

    Private Sub TSMI_Tylko_Odczyt_CheckedChanged(sender As Object, e As EventArgs) Handles TSMI_Tylko_Odczyt.CheckedChanged
        ' A checked item means read-only, so editing is its opposite.
        Ustaw_Edycje(Not TSMI_Tylko_Odczyt.Checked)
    End Sub

    Private Sub CheckBox_Edycja_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Edycja.CheckedChanged
        Ustaw_Edycje(CheckBox_Edycja.Checked)
    End Sub

    ''' <summary>Edycja komórek w siatce (kolumny tylko do odczytu dalej są zablokowane).</summary>
    Private Sub Ustaw_Edycje(ByVal Czy_Edycja As Boolean)
        DGV.ReadOnly = Not Czy_Edycja
        ' EditProgrammatically stops the user from starting an edit; EditOnKeystrokeOrF2 allows it
        ' by typing or F2.
        DGV.EditMode = If(Czy_Edycja, DataGridViewEditMode.EditOnKeystrokeOrF2, DataGridViewEditMode.EditProgrammatically)
        If Czy_Edycja Then Ustaw_Kolumny() ' DGV.ReadOnly = False odblokowuje wszystkie kolumny; przywraca ich ustawienia
        ' Setting Checked raises CheckedChanged, which calls this method again with the same
        ' value; that call finds the item already matching and stops there.
        If TSMI_Tylko_Odczyt.Checked = Czy_Edycja Then TSMI_Tylko_Odczyt.Checked = Not Czy_Edycja
    End Sub

    ''' <summary>Chowa wiersz sum (pod siatką, gdy któraś kolumna ma sumowanie) i nie pokazuje go więcej.</summary>
    Public Sub WierszSumowania_Ukryj()
        _Sumy_Ukryte = True
        ' The label may not exist yet; the flag keeps Pokaz_Sumy from creating or showing it
        ' later.
        If Label_Sumy IsNot Nothing Then Label_Sumy.Visible = False
    End Sub

    Private Sub Pokaz_Sumy()
        If _Widok Is Nothing Then Exit Sub
        Dim sumy As New List(Of String)
        For Each k As Kolumny_Class.Kolumna_Class In Kolumny.Lista
            If Not k.Sumuj OrElse Not _Dane.Columns.Contains(k.SQL_DataColumn_Alias) Then Continue For
            Dim s As Decimal = 0
            ' Sums run over the view, so only filtered rows count; DBNull and non-numeric values
            ' are skipped, so 12.5, DBNull and "x" give 12.50.
            For Each w As DataRowView In _Widok
                Dim v As Object = w(k.SQL_DataColumn_Alias)
                If Not IsDBNull(v) AndAlso IsNumeric(v) Then s += CDec(v)
            Next
            sumy.Add(If(k.DGV_ColumnHeaderText <> "", k.DGV_ColumnHeaderText, k.SQL_DataColumn_Alias) & ": " & s.ToString("N2"))
        Next
        ' The label is hidden when no column is summed, when sums are switched off, or when the
        ' grid has no parent to hold it.
        If sumy.Count = 0 OrElse _Sumy_Ukryte OrElse DGV.Parent Is Nothing Then
            If Label_Sumy IsNot Nothing Then Label_Sumy.Visible = False
            Exit Sub
        End If
        If Label_Sumy Is Nothing Then
            ' The label is created once, and the grid is shortened once by its 18-pixel height to
            ' make room for it.
            Label_Sumy = New Label With {.Name = DGV.Name & "_Sumy", .AutoSize = False, .Height = 18, .BackColor = SystemColors.Info}
            DGV.Height -= Label_Sumy.Height
            DGV.Parent.Controls.Add(Label_Sumy)
        End If
        ' The label is placed right below the grid, as wide as it, each time the sums are
        ' refreshed.
        Label_Sumy.SetBounds(DGV.Left, DGV.Bottom, DGV.Width, Label_Sumy.Height)
        ' The label keeps the grid's left and right anchors and follows its bottom edge when the
        ' grid is anchored there; otherwise it is anchored to the top.
        Label_Sumy.Anchor = (DGV.Anchor And (AnchorStyles.Left Or AnchorStyles.Right)) Or If((DGV.Anchor And AnchorStyles.Bottom) = 0, AnchorStyles.Top, AnchorStyles.Bottom)
        Label_Sumy.Text = "Razem: " & String.Join("   ", sumy)
        Label_Sumy.Visible = True
    End Sub

#End Region

End Class
