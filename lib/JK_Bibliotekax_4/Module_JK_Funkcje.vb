Imports System.Globalization

Partial Public Module Module_JK_Funkcje

    ''' <summary>The date forms met in supplier files, tried in this order before the current culture.</summary>
    Private ReadOnly Formy_Daty As String() = {
        "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd H:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-ddTHH:mm:ss",
        "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ssK", "yyyy-MM-ddTHH:mm:ss.FFFFFFFK",
        "dd.MM.yyyy", "d.M.yyyy", "dd.MM.yyyy HH:mm:ss", "d.M.yyyy H:mm:ss", "dd.MM.yyyy HH:mm",
        "dd-MM-yyyy", "dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss", "yyyy.MM.dd", "yyyy/MM/dd", "yyyyMMdd"}

    ''' <summary>
    ''' The date of a value read from a file, or no value (Nothing) when it holds no date. A Date is taken as it is;
    ''' Nothing, DBNull and blank text give Nothing. Text is read with Format when one is given, otherwise in the
    ''' forms 2024-02-26, 2024-02-26T10:15:00 (with fractions or a zone), 26.02.2024, 26-02-2024, 26/02/2024,
    ''' 2024.02.26, 2024/02/26, 20240226 (the dotted and ISO forms may carry a time), and last in the current
    ''' culture. A zone is dropped: the local date and time as written are kept.
    ''' </summary>
    Public Function JK_Data_Parse(Wartosc As Object, Optional Format As String = "") As Date?
        If IsNothing(Wartosc) OrElse IsDBNull(Wartosc) Then Return Nothing
        If TypeOf Wartosc Is Date Then Return CDate(Wartosc)
        If TypeOf Wartosc Is DateTimeOffset Then Return CType(Wartosc, DateTimeOffset).DateTime
        Dim tekst As String = CStr(Wartosc).Trim
        If tekst = "" Then Return Nothing
        Dim wynik As Date
        If Not String.IsNullOrEmpty(Format) Then
            If Date.TryParseExact(tekst, Format, CultureInfo.InvariantCulture, DateTimeStyles.None, wynik) Then Return wynik
            Return Nothing
        End If
        Dim z_strefa As DateTimeOffset
        If tekst.Contains("T") AndAlso DateTimeOffset.TryParseExact(tekst, {"yyyy-MM-ddTHH:mm:ssK", "yyyy-MM-ddTHH:mm:ss.FFFFFFFK"}, CultureInfo.InvariantCulture, DateTimeStyles.None, z_strefa) Then
            Return z_strefa.DateTime
        End If
        If Date.TryParseExact(tekst, Formy_Daty, CultureInfo.InvariantCulture, DateTimeStyles.None, wynik) Then Return wynik
        If Date.TryParse(tekst, CultureInfo.CurrentCulture, DateTimeStyles.None, wynik) Then Return wynik
        Return Nothing
    End Function

    ''' <summary>The text ending with Znak: the text itself when it already ends with it, otherwise the text followed by it.</summary>
    Public Function JK_LastChar(Tekst As String, Znak As String) As String
        Dim t As String = If(Tekst, "")
        If t.EndsWith(Znak, StringComparison.Ordinal) Then Return t
        Return t & Znak
    End Function

    ''' <summary>The smaller of the two numbers.</summary>
    Public Function JK_MIN(a As Integer, b As Integer) As Integer
        Return Math.Min(a, b)
    End Function

    ''' <summary>Zamiennik when the value is Nothing or DBNull, otherwise the value.</summary>
    Public Function JK_Nothing(Wartosc As Object, Zamiennik As Object) As Object
        If IsNothing(Wartosc) OrElse IsDBNull(Wartosc) Then Return Zamiennik
        Return Wartosc
    End Function

    ''' <summary>The text split at every occurrence of the separator string (String.Split with a string separator).</summary>
    Public Function JK_Split(Tekst As String, Separator As String, Opcje As StringSplitOptions) As String()
        Return If(Tekst, "").Split(New String() {Separator}, Opcje)
    End Function

    ''' <summary>
    ''' Encodes the text (Base64 of its UTF-8 bytes) when Koduj is True. Only encoding is written: False is
    ''' refused.
    ''' </summary>
    Public Function JK_Kr(Tekst As String, Koduj As Boolean) As String
        If Not Koduj Then Throw New NotSupportedException("JK_Kr: only encoding (True) is written.")
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(If(Tekst, "")))
    End Function

    ''' <summary>A reminder left in code paths that are not finished: writes the calling method to the debug output.</summary>
    Public Sub JK_Funkcje_Do_Zrobienia_Przypomnienie()
        Dim m As Reflection.MethodBase = New StackFrame(1).GetMethod()
        Debug.WriteLine("Do zrobienia: " & If(IsNothing(m), "?", m.DeclaringType?.Name & "." & m.Name))
    End Sub

End Module
