''' <summary>
''' Okno statusu (dziennik operacji): lista wierszy dopisywanych przez Form_Status_Dodaj_Opis. Pierwsze dwa znaki
''' "#X" wybierają styl wiersza i nie są pokazywane: #C błąd (czerwony; liczony w Form_Status_Bledow i ustawia
''' Form_Status_Status_Blad), #P ostrzeżenie (pomarańczowy; liczony w Form_Status_Ostrzezen), #S podsumowanie
''' (pogrubiony), #Z sukces (zielony). Okno jest niemodalne, pokazuje się przy dopisaniu wiersza.
''' </summary>
Public Module Module_Form_Status

    ''' <summary>True od dopisania błędu (#C); wołający zerują go sami przed operacją, Form_Status_Kasuj_Poprzedne_Statusy też.</summary>
    Public Form_Status_Status_Blad As Boolean

    Friend Enum Styl_Wiersza
        Zwykly
        Blad
        Ostrzezenie
        Podsumowanie
        Sukces
        Debug
    End Enum

    Friend Class Wiersz_Statusu
        Public Tekst As String
        Public Styl As Styl_Wiersza
    End Class

    Private ReadOnly _Wiersze As New List(Of Wiersz_Statusu)
    Private _Bledow As Integer
    Private _Ostrzezen As Integer
    Private _Okno As Form_Status

    ''' <summary>Liczba błędów (#C) od ostatniego kasowania.</summary>
    Public ReadOnly Property Form_Status_Bledow As Integer
        Get
            Return _Bledow
        End Get
    End Property

    ''' <summary>Liczba ostrzeżeń (#P) od ostatniego kasowania.</summary>
    Public ReadOnly Property Form_Status_Ostrzezen As Integer
        Get
            Return _Ostrzezen
        End Get
    End Property

    ''' <summary>Okno statusu (tworzone, gdy go nie ma).</summary>
    Public ReadOnly Property Form_Status_Formatka As Form
        Get
            If _Okno Is Nothing OrElse _Okno.IsDisposed Then
                _Okno = New Form_Status
                For Each w As Wiersz_Statusu In _Wiersze
                    _Okno.Dodaj(w)
                Next
                _Okno.Ustaw_Tytul(_Bledow, _Ostrzezen)
            End If
            Return _Okno
        End Get
    End Property

    ''' <summary>
    ''' Dopisuje wiersz (tekst z vbCrLf daje kilka wierszy w tym samym stylu) i pokazuje okno.
    ''' Czy_Komunikat: tekst idzie też do JK_Komunikat; Plik_Logu: gdy niepusty, wiersz jest dopisany też do tego pliku;
    ''' Czy_Wyczysc: najpierw kasuje poprzednie wiersze; Czy_Bez_Okna: nie pokazuje okna (wiersz i tak jest na liście).
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(ByVal Opis As String, Optional ByVal Czy_Komunikat As Boolean = False, Optional ByVal Plik_Logu As String = "",
                                      Optional ByVal Czy_Wyczysc As Boolean = False, Optional ByVal Czy_Bez_Okna As Boolean = False)
        If Czy_Wyczysc Then Form_Status_Kasuj_Poprzedne_Statusy()
        Dim styl As Styl_Wiersza = Styl_Wiersza.Zwykly
        Dim tekst As String = Rozpoznaj_Styl(Opis & "", styl)
        Select Case styl
            Case Styl_Wiersza.Blad
                _Bledow += 1
                Form_Status_Status_Blad = True
            Case Styl_Wiersza.Ostrzezenie
                _Ostrzezen += 1
        End Select
        Dopisz(tekst, styl, Not Czy_Bez_Okna)
        If (Plik_Logu & "").Trim <> "" Then
            IO.File.AppendAllText(Plik_Logu, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & tekst & vbCrLf)
        End If
        If Czy_Komunikat Then
            JK_Komunikat(If(styl = Styl_Wiersza.Blad, _Tlo.Czerwone, _Tlo.Standard), If(styl = Styl_Wiersza.Blad, _Ikona.Blad, _Ikona.Informacja), "", tekst)
        End If
    End Sub

    ''' <summary>
    ''' Wiersz śledzenia: zawsze do Debug; do okna statusu (szary, bez pokazywania okna) tylko przy podłączonym debugerze.
    ''' Pozostałe argumenty jak w Form_Status_Dodaj_Opis.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis_Debug(ByVal Opis As String, Optional ByVal Czy_Komunikat As Boolean = False, Optional ByVal Plik_Logu As String = "",
                                            Optional ByVal Czy_Wyczysc As Boolean = False)
        System.Diagnostics.Debug.WriteLine(Opis)
        If Not Debugger.IsAttached Then Exit Sub
        If Czy_Wyczysc Then Form_Status_Kasuj_Poprzedne_Statusy()
        Dopisz(Opis & "", Styl_Wiersza.Debug, False)
        If (Plik_Logu & "").Trim <> "" Then IO.File.AppendAllText(Plik_Logu, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Opis & vbCrLf)
        If Czy_Komunikat Then JK_Komunikat(_Tlo.Standard, _Ikona.Informacja, "", Opis)
    End Sub

    ''' <summary>Kasuje wiersze, liczniki błędów i ostrzeżeń oraz Form_Status_Status_Blad.</summary>
    Public Sub Form_Status_Kasuj_Poprzedne_Statusy()
        _Wiersze.Clear()
        _Bledow = 0
        _Ostrzezen = 0
        Form_Status_Status_Blad = False
        If _Okno IsNot Nothing AndAlso Not _Okno.IsDisposed Then
            _Okno.Wyczysc()
            _Okno.Ustaw_Tytul(0, 0)
        End If
    End Sub

    ''' <summary>Zamyka okno statusu (wiersze zostają do następnego kasowania).</summary>
    Public Sub Form_Status_Zamknij_Okno()
        If _Okno IsNot Nothing AndAlso Not _Okno.IsDisposed Then _Okno.Close()
        _Okno = Nothing
    End Sub

    ''' <summary>Zdejmuje z tekstu znacznik "#X" i oddaje styl, który wybiera.</summary>
    Friend Function Rozpoznaj_Styl(ByVal Opis As String, ByRef Styl As Styl_Wiersza) As String
        Styl = Styl_Wiersza.Zwykly
        If Opis.Length < 2 OrElse Opis(0) <> "#"c OrElse Not Char.IsLetter(Opis(1)) Then Return Opis
        Select Case Char.ToUpperInvariant(Opis(1))
            Case "C"c : Styl = Styl_Wiersza.Blad
            Case "P"c : Styl = Styl_Wiersza.Ostrzezenie
            Case "S"c : Styl = Styl_Wiersza.Podsumowanie
            Case "Z"c : Styl = Styl_Wiersza.Sukces
        End Select
        Return Opis.Substring(2)
    End Function

    Private Sub Dopisz(ByVal Tekst As String, ByVal Styl As Styl_Wiersza, ByVal Pokaz_Okno As Boolean)
        Dim okno As Form_Status = CType(Form_Status_Formatka, Form_Status)
        For Each linia As String In Tekst.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
            Dim w As New Wiersz_Statusu With {.Tekst = linia, .Styl = Styl}
            _Wiersze.Add(w)
            okno.Dodaj(w)
        Next
        okno.Ustaw_Tytul(_Bledow, _Ostrzezen)
        If Pokaz_Okno AndAlso Not okno.Visible Then okno.Show()
        If okno.Visible Then okno.Refresh()
    End Sub

    ''' <summary>Okno statusu: lista wierszy w kolorach ich stylu i przycisk Zamknij.</summary>
    Friend Class Form_Status
        Inherits Form

        Friend ReadOnly ListView_Status As New ListView With {.Name = "ListView_Status", .Dock = DockStyle.Fill, .View = View.Details,
                                                              .FullRowSelect = True, .HeaderStyle = ColumnHeaderStyle.None}
        Private WithEvents Button_Zamknij As New Button With {.Name = "Button_Zamknij", .Text = "Zamknij", .Dock = DockStyle.Bottom, .Height = 30}

        Public Sub New()
            Name = "Form_Status"
            Text = "Status"
            ClientSize = New Size(640, 320)
            StartPosition = FormStartPosition.CenterScreen
            ShowInTaskbar = False
            TopMost = True
            ListView_Status.Columns.Add("Opis", 1000)
            Controls.Add(ListView_Status)
            Controls.Add(Button_Zamknij)
        End Sub

        Friend Sub Dodaj(ByVal w As Wiersz_Statusu)
            Dim el As New ListViewItem(w.Tekst)
            Select Case w.Styl
                Case Styl_Wiersza.Blad : el.ForeColor = Color.Red
                Case Styl_Wiersza.Ostrzezenie : el.ForeColor = Color.DarkOrange
                Case Styl_Wiersza.Sukces : el.ForeColor = Color.Green
                Case Styl_Wiersza.Debug : el.ForeColor = Color.Gray
                Case Styl_Wiersza.Podsumowanie : el.Font = New Font(ListView_Status.Font, FontStyle.Bold)
            End Select
            ListView_Status.Items.Add(el)
            If ListView_Status.IsHandleCreated Then el.EnsureVisible()
        End Sub

        Friend Sub Wyczysc()
            ListView_Status.Items.Clear()
        End Sub

        Friend Sub Ustaw_Tytul(ByVal Bledow As Integer, ByVal Ostrzezen As Integer)
            Text = "Status (błędów: " & Bledow & ", ostrzeżeń: " & Ostrzezen & ")"
        End Sub

        Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
            Close()
        End Sub
    End Class

End Module
