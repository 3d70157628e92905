Imports System.Globalization
Imports ExcelDataReader

Public Module JK_Funkcje_Plikow

    ''' <summary>
    ''' One sheet of an Excel file (.xls or .xlsx, told apart by content) as a DataTable named after the sheet.
    ''' <list type="bullet">
    ''' <item>Arkusz: the sheet's name (trimmed, case-insensitive); a file without it throws ArgumentException.</item>
    ''' <item>Kodowanie: the code page for old .xls files that do not name one (Domyslne: Windows-1252).</item>
    ''' <item>Wiersz_Poczatkowy: the 1-based row where reading starts; the rows above it are skipped.</item>
    ''' <item>Czy_Naglowek: True: that row gives the column names, trimmed, with "." written as "#" (as the Excel
    ''' OLE DB driver names them, e.g. "Belegnr." is "Belegnr#"); an empty name is "F" and the column number, a
    ''' repeated one gets the column number appended. False: the columns are F1, F2, ... and that row is data.</item>
    ''' <item>Ile_Wierszy: at most this many data rows (the demo passes 5); a negative number reads all.</item>
    ''' </list>
    ''' Rows with no value are left out. A column whose every value is a date holds Date; any other column holds the
    ''' cells as text in the current culture (a number 2.5 is "2,5" under pl-PL); an empty cell is DBNull. The
    ''' Boolean Opcja and the two strings are passed as False, "" and "" by every caller and change nothing.
    ''' </summary>
    Public Function JK_Plik_XLS_to_DataTable(Plik As String, Arkusz As String, Kodowanie As JK_CRC32_Module._Encoding_Enum, Czy_Naglowek As Boolean, Wiersz_Poczatkowy As Integer, Opcja As Boolean, Ile_Wierszy As Integer, Optional Opcja_Tekst1 As String = "", Optional Opcja_Tekst2 As String = "") As DataTable
        Dim konfiguracja As New ExcelReaderConfiguration
        If Kodowanie <> JK_CRC32_Module._Encoding_Enum.Domyslne Then konfiguracja.FallbackEncoding = JK_CRC32_Module.Oddaj_Encoding(Kodowanie)

        Dim naglowek As Object() = Nothing
        Dim wiersze As New List(Of Object())
        Dim nazwa_arkusza As String = Nothing
        Using strumien As New IO.FileStream(Plik, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Using czytnik As IExcelDataReader = ExcelReaderFactory.CreateReader(strumien, konfiguracja)
                Do
                    If String.Equals(If(czytnik.Name, "").Trim, If(Arkusz, "").Trim, StringComparison.OrdinalIgnoreCase) Then
                        nazwa_arkusza = czytnik.Name
                        Exit Do
                    End If
                Loop While czytnik.NextResult()
                If IsNothing(nazwa_arkusza) Then Throw New ArgumentException("Brak arkusza '" & Arkusz & "' w pliku " & Plik)

                Dim nr_wiersza As Integer = 0
                While czytnik.Read()
                    nr_wiersza += 1
                    If nr_wiersza < Wiersz_Poczatkowy Then Continue While
                    Dim wartosci(czytnik.FieldCount - 1) As Object
                    Dim pusty As Boolean = True
                    For i As Integer = 0 To czytnik.FieldCount - 1
                        Dim v As Object = czytnik.GetValue(i)
                        If TypeOf v Is String AndAlso CStr(v).Trim = "" Then v = Nothing
                        wartosci(i) = v
                        If Not IsNothing(v) Then pusty = False
                    Next
                    If Czy_Naglowek AndAlso IsNothing(naglowek) Then
                        naglowek = wartosci
                        Continue While
                    End If
                    If pusty Then Continue While
                    If Ile_Wierszy >= 0 AndAlso wiersze.Count >= Ile_Wierszy Then Exit While
                    wiersze.Add(wartosci)
                End While
            End Using
        End Using

        ' Columns up to the last one that has a name or a value.
        Dim liczba_kolumn As Integer = 0
        For Each w As Object() In If(IsNothing(naglowek), wiersze, wiersze.Concat({naglowek}))
            For i As Integer = w.Length - 1 To 0 Step -1
                If Not IsNothing(w(i)) Then
                    liczba_kolumn = Math.Max(liczba_kolumn, i + 1)
                    Exit For
                End If
            Next
        Next

        Dim tabela As New DataTable(nazwa_arkusza)
        For i As Integer = 0 To liczba_kolumn - 1
            Dim nazwa As String = ""
            If Not IsNothing(naglowek) AndAlso i < naglowek.Length AndAlso Not IsNothing(naglowek(i)) Then nazwa = Convert.ToString(naglowek(i), CultureInfo.CurrentCulture).Trim.Replace(".", "#")
            If nazwa = "" Then nazwa = "F" & (i + 1)
            If tabela.Columns.Contains(nazwa) Then nazwa &= (i + 1)
            Dim same_daty As Boolean = True
            For Each w As Object() In wiersze
                If i < w.Length AndAlso Not IsNothing(w(i)) AndAlso Not TypeOf w(i) Is Date Then
                    same_daty = False
                    Exit For
                End If
            Next
            tabela.Columns.Add(nazwa, If(same_daty, GetType(Date), GetType(String)))
        Next

        For Each w As Object() In wiersze
            Dim r As DataRow = tabela.NewRow()
            For i As Integer = 0 To liczba_kolumn - 1
                If i >= w.Length OrElse IsNothing(w(i)) Then
                    r(i) = DBNull.Value
                ElseIf tabela.Columns(i).DataType Is GetType(Date) Then
                    r(i) = w(i)
                Else
                    r(i) = Convert.ToString(w(i), CultureInfo.CurrentCulture)
                End If
            Next
            tabela.Rows.Add(r)
        Next
        Return tabela
    End Function

End Module
