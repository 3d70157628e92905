Imports System.Drawing.Drawing2D

''' <summary>
''' Wspólne elementy graficzne biblioteki: tła i ikony komunikatu (JK_Komunikat), ikony przycisków,
''' łączenie kilku obrazków w jeden oraz podświetlanie przycisków pod myszą.
''' </summary>
Public Module JK_Funkcje_Graficzne

    ''' <summary>Tło okna komunikatu. Tlo_N ma wartość N (wywołania podają też samą liczbę, np. 1).</summary>
    Public Enum _Tlo
        Brak = 0
        Tlo_1 = 1
        Tlo_3_CZARWONA = 3
        Tlo_7_CZARNAYCZCONKA = 7
        Tlo_32_POMARANCZOWA = 32
        ''' <summary>
        ''' Members after Standard have no value of their own, so they take 101, 102 and so on in
        ''' order. Numbers passed by callers only work for the members with explicit values, and
        ''' putting a new member above Tlo_Tęcza shifts every value below it.
        ''' </summary>
        Standard = 100
        Tlo_System
        Biale
        Bialy
        komunikat
        Informacja
        Niebieski
        Zielony
        Ostrzezenie
        Czerwone
        Czerwony
        Tlo_Czerwony
        Red
        Blad
        CError
        Error2
        Czerwone_Szare
        blokada
        zColor1
        Tlo_Tęcza
    End Enum

    ''' <summary>Ikona okna komunikatu. Ikona_20 i error_18 mają wartości ze swoich nazw (wywołania podają 20).</summary>
    Public Enum _Ikona
        error_18 = 18
        Ikona_20 = 20
        ''' <summary>
        ''' As in _Tlo, the unnumbered members after Informacja take 101 upward, which keeps them
        ''' clear of 18 and 20.
        ''' </summary>
        Informacja = 100
        komunikat
        Karteczka
        Pytanie
        Pytajnik_3_5
        Wybor
        Uwaga
        Exclamation
        Ostrzeżenie
        Wykrzyknik_1_2
        Wykrzyknik_3_4
        Blad
        Bladd
        Bledna_struktura_pliku
        Czerwona_X
        Error2
        Error_
        Error_Ciemny
        Error_System
        X
        [Stop]
        blokada
    End Enum

    ''' <summary>Ikona przycisku komunikatu. Brak = 0 i OK = 1 (wywołania podają też 0 i 1).</summary>
    Public Enum _Button_Ikona
        Brak = 0
        OK = 1
        ''' <summary>
        ''' The unnumbered members continue from OK: Zaakceptuj is 2, Zamknij 3, Nie 4, Ikona_Bledna
        ''' 5 and Blank 6.
        ''' </summary>
        Zaakceptuj
        Zamknij
        Nie
        Ikona_Bledna
        Blank
    End Enum

    ''' <summary>Zestaw obrazków do narysowania jednym obrazem (JK_Polacz_Wiele_Image).</summary>
    Public Class JK_Img_Struc

        ''' <summary>Jeden obrazek i prostokąt, w który ma być wpisany.</summary>
        Public Class Img
            ''' <summary>
            ''' X, Y, Width and Height are the target rectangle in pixels of the result bitmap.
            ''' DrawImage stretches Img to fill it, so the aspect ratio is kept only if the
            ''' rectangle keeps it.
            ''' </summary>
            Public Img As Image
            Public X As Integer
            Public Y As Integer
            Public Width As Integer
            Public Height As Integer
        End Class

        ''' <summary>
        ''' Entries are drawn in the order they were added, so a later image paints over an earlier
        ''' one where they overlap. Nothing entries are accepted here and skipped when drawing.
        ''' </summary>
        Friend ReadOnly Obrazki As New List(Of Img)

        Public Sub Dodaj_IMG(ByVal obrazek As Img)
            Obrazki.Add(obrazek)
        End Sub

    End Class

    ''' <summary>Rysuje wszystkie obrazki zestawu, w kolejności dodania, na przezroczystej bitmapie Rozmiar x Rozmiar.</summary>
    Public Function JK_Polacz_Wiele_Image(ByVal Obrazy As JK_Img_Struc, ByVal Rozmiar As Integer) As Image
        ' The result is always square. Parts of a rectangle outside 0..Rozmiar are clipped, and
        ' the returned bitmap belongs to the caller.
        Dim bmp As New Bitmap(Rozmiar, Rozmiar)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.Transparent)
            ' Bicubic interpolation is set because each image is scaled to its own rectangle.
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
            If Obrazy IsNot Nothing Then
                For Each o As JK_Img_Struc.Img In Obrazy.Obrazki
                    If o IsNot Nothing AndAlso o.Img IsNot Nothing Then g.DrawImage(o.Img, New Rectangle(o.X, o.Y, o.Width, o.Height))
                Next
            End If
        End Using
        Return bmp
    End Function

    ''' <summary>Rysuje dwa obrazki, każdy w swoim prostokącie, na przezroczystej bitmapie Rozmiar x Rozmiar.</summary>
    Public Function JK_Polacz_Image(ByVal Img1 As Image, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal Width1 As Integer, ByVal Height1 As Integer,
                                    ByVal Img2 As Image, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal Width2 As Integer, ByVal Height2 As Integer,
                                    ByVal Rozmiar As Integer) As Image
        ' Img2 is added second, so it covers Img1 where they overlap. Either image may be Nothing
        ' and is then just left out.
        Dim zestaw As New JK_Img_Struc
        zestaw.Dodaj_IMG(New JK_Img_Struc.Img With {.Img = Img1, .X = X1, .Y = Y1, .Width = Width1, .Height = Height1})
        zestaw.Dodaj_IMG(New JK_Img_Struc.Img With {.Img = Img2, .X = X2, .Y = Y2, .Width = Width2, .Height = Height2})
        Return JK_Polacz_Wiele_Image(zestaw, Rozmiar)
    End Function

    ''' <summary>
    ''' Podświetla każdy przycisk formatki (także w kontenerach) pod kursorem myszy: kursor dłoni i jaśniejsze tło;
    ''' po zjechaniu myszą wraca poprzedni wygląd.
    ''' </summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(ByVal Formatka As Control)
        If Formatka Is Nothing Then Exit Sub
        ' Only controls present at the time of the call get handlers, so controls added later are
        ' not highlighted. A second call adds the handlers again; the ContainsKey check on enter
        ' and the single dictionary entry on leave keep this harmless.
        For Each c As Control In Formatka.Controls
            If TypeOf c Is ButtonBase Then
                AddHandler c.MouseEnter, AddressOf Przycisk_MouseEnter
                AddHandler c.MouseLeave, AddressOf Przycisk_MouseLeave
            End If
            ' The method recurses into any control with children (panels, group boxes and so on),
            ' so buttons at any depth are covered.
            If c.HasChildren Then JK_Dodaj_Handler_MouseEnter_Leave(c)
        Next
    End Sub

    ''' <summary>
    ''' Maps each highlighted control to its colour from before highlighting. A control has an entry
    ''' only between its MouseEnter and MouseLeave, and one dictionary serves every form.
    ''' </summary>
    Private ReadOnly _Kolory_Przed_Podswietleniem As New Dictionary(Of Control, Color)

    Private Sub Przycisk_MouseEnter(sender As Object, e As EventArgs)
        Dim c As Control = CType(sender, Control)
        ' A disabled button is not highlighted. A control already in the dictionary is skipped so
        ' that its saved colour is never overwritten with the lightened one.
        If Not c.Enabled OrElse _Kolory_Przed_Podswietleniem.ContainsKey(c) Then Exit Sub
        _Kolory_Przed_Podswietleniem(c) = c.BackColor
        c.Cursor = Cursors.Hand
        ' A fully transparent BackColor (alpha 0) cannot be lightened usefully, so
        ' SystemColors.Control is lightened instead.
        c.BackColor = ControlPaint.Light(If(c.BackColor.A = 0, SystemColors.Control, c.BackColor))
    End Sub

    Private Sub Przycisk_MouseLeave(sender As Object, e As EventArgs)
        Dim c As Control = CType(sender, Control)
        Dim kolor As Color
        ' Only a control that was entered while enabled has an entry. For any other control,
        ' leaving changes neither its colour nor its cursor.
        If _Kolory_Przed_Podswietleniem.TryGetValue(c, kolor) Then
            c.BackColor = kolor
            c.Cursor = Cursors.Default
            _Kolory_Przed_Podswietleniem.Remove(c)
        End If
    End Sub

#Region "Kolory tła i rysowane ikony (dla okien biblioteki)"

    ''' <summary>Kolor tła okna i kolor tekstu dla danego tła.</summary>
    Friend Sub Kolory_Tla(ByVal Tlo As _Tlo, ByRef Kolor_Tla As Color, ByRef Kolor_Tekstu As Color)
        ' The text colour is black for every background; only the background colour varies.
        Kolor_Tekstu = Color.Black
        Select Case Tlo
            ' Several names share one background. Any value not listed here, including a plain
            ' number that matches no member, falls through to Case Else.
            Case _Tlo.Czerwone, _Tlo.Czerwony, _Tlo.Tlo_Czerwony, _Tlo.Red, _Tlo.Blad, _Tlo.CError, _Tlo.Error2, _Tlo.Tlo_3_CZARWONA
                Kolor_Tla = Color.FromArgb(255, 205, 205)
            Case _Tlo.Czerwone_Szare
                Kolor_Tla = Color.FromArgb(225, 200, 200)
            Case _Tlo.Tlo_32_POMARANCZOWA, _Tlo.Ostrzezenie
                Kolor_Tla = Color.FromArgb(255, 220, 170)
            Case _Tlo.Zielony
                Kolor_Tla = Color.FromArgb(210, 245, 210)
            Case _Tlo.Niebieski, _Tlo.Informacja, _Tlo.komunikat
                Kolor_Tla = Color.FromArgb(210, 228, 255)
            Case _Tlo.blokada
                Kolor_Tla = Color.FromArgb(215, 215, 215)
            Case _Tlo.zColor1, _Tlo.Tlo_1
                Kolor_Tla = Color.FromArgb(255, 250, 205)
            Case _Tlo.Tlo_Tęcza
                Kolor_Tla = Color.FromArgb(235, 225, 255)
            Case _Tlo.Biale, _Tlo.Bialy
                Kolor_Tla = Color.White
            Case Else ' Brak, Standard, Tlo_System, Tlo_7_CZARNAYCZCONKA (jasne tło, czarna czcionka)
                Kolor_Tla = SystemColors.Control
        End Select
    End Sub

    ''' <summary>
    ''' These are the shapes that can actually be drawn; the many public _Ikona and _Button_Ikona
    ''' names are mapped onto them.
    ''' </summary>
    Private Enum Rodzaj_Ikony
        Informacja
        Pytanie
        Ostrzezenie
        Blad
        [Stop]
        Zatwierdz
        Odrzuc
    End Enum

    ''' <summary>Ikona komunikatu narysowana w kwadracie Rozmiar x Rozmiar.</summary>
    Friend Function Rysuj_Ikone(ByVal Ikona As _Ikona, ByVal Rozmiar As Integer) As Bitmap
        ' For example, 18 (error_18) draws the Blad shape, while 20 (Ikona_20) or any unmatched
        ' number falls to Case Else and draws Informacja.
        Select Case Ikona
            Case _Ikona.Pytanie, _Ikona.Pytajnik_3_5, _Ikona.Wybor
                Return Rysuj(Rodzaj_Ikony.Pytanie, Rozmiar)
            Case _Ikona.Uwaga, _Ikona.Exclamation, _Ikona.Ostrzeżenie, _Ikona.Wykrzyknik_1_2, _Ikona.Wykrzyknik_3_4
                Return Rysuj(Rodzaj_Ikony.Ostrzezenie, Rozmiar)
            Case _Ikona.Blad, _Ikona.Bladd, _Ikona.Bledna_struktura_pliku, _Ikona.Czerwona_X, _Ikona.Error2, _Ikona.Error_,
                 _Ikona.Error_Ciemny, _Ikona.Error_System, _Ikona.X, _Ikona.error_18
                Return Rysuj(Rodzaj_Ikony.Blad, Rozmiar)
            Case _Ikona.Stop, _Ikona.blokada
                Return Rysuj(Rodzaj_Ikony.Stop, Rozmiar)
            Case Else ' Informacja, komunikat, Karteczka, Ikona_20
                Return Rysuj(Rodzaj_Ikony.Informacja, Rozmiar)
        End Select
    End Function

    ''' <summary>Ikona przycisku komunikatu; Nothing dla Brak i Blank.</summary>
    Friend Function Rysuj_Ikone_Przycisku(ByVal Ikona As _Button_Ikona, ByVal Rozmiar As Integer) As Bitmap
        ' Brak, Blank and any unmatched number return Nothing, so callers must allow for no image.
        Select Case Ikona
            Case _Button_Ikona.OK, _Button_Ikona.Zaakceptuj
                Return Rysuj(Rodzaj_Ikony.Zatwierdz, Rozmiar)
            Case _Button_Ikona.Nie, _Button_Ikona.Zamknij, _Button_Ikona.Ikona_Bledna
                Return Rysuj(Rodzaj_Ikony.Odrzuc, Rozmiar)
            Case Else
                Return Nothing
        End Select
    End Function

    Private Function Rysuj(ByVal Rodzaj As Rodzaj_Ikony, ByVal Rozmiar As Integer) As Bitmap
        Dim bmp As New Bitmap(Rozmiar, Rozmiar)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.Transparent)
            g.SmoothingMode = SmoothingMode.AntiAlias
            ' The shape is inset 1 px and shrunk by 3 so its anti-aliased edge stays inside the
            ' bitmap; at Rozmiar 32 it is (1, 1, 29, 29).
            Dim r As New Rectangle(1, 1, Rozmiar - 3, Rozmiar - 3)
            ' Coordinates below are laid out on a 32-pixel grid and scaled by s. At Rozmiar 16, s
            ' is 0.5, so a cross runs from 4.5 to 11.5 with a 2-pixel pen.
            Dim s As Single = Rozmiar / 32.0F
            Select Case Rodzaj
                Case Rodzaj_Ikony.Informacja, Rodzaj_Ikony.Pytanie
                    g.FillEllipse(Brushes.RoyalBlue, r)
                    Znak(g, If(Rodzaj = Rodzaj_Ikony.Pytanie, "?", "i"), r)
                Case Rodzaj_Ikony.Ostrzezenie
                    ' The triangle's apex is at the top centre and its base lies 2 px above the
                    ' bottom edge, between x = 1 and x = Rozmiar - 2.
                    g.FillPolygon(Brushes.Orange, {New PointF(Rozmiar / 2.0F, 1), New PointF(Rozmiar - 2, Rozmiar - 2), New PointF(1, Rozmiar - 2)})
                    ' The "!" is centred in a rectangle moved down by 4*s so it sits in the wider
                    ' lower part of the triangle.
                    Znak(g, "!", New Rectangle(r.X, r.Y + CInt(4 * s), r.Width, r.Height - CInt(4 * s)))
                Case Rodzaj_Ikony.Blad, Rodzaj_Ikony.Odrzuc
                    ' Odrzuc draws only the cross, in Firebrick, on a transparent ground, while
                    ' Blad draws a white cross on a filled circle.
                    If Rodzaj = Rodzaj_Ikony.Blad Then g.FillEllipse(Brushes.Firebrick, r)
                    Using p As New Pen(If(Rodzaj = Rodzaj_Ikony.Blad, Color.White, Color.Firebrick), 4 * s)
                        g.DrawLine(p, 9 * s, 9 * s, 23 * s, 23 * s)
                        g.DrawLine(p, 23 * s, 9 * s, 9 * s, 23 * s)
                    End Using
                Case Rodzaj_Ikony.Stop
                    ' a is how far each corner is cut in and b is the far edge, so the eight
                    ' points form an octagon. At Rozmiar 32, a is 9.28 and b is 30, so b - a + 1
                    ' is 21.72 and the top edge runs from x 9.28 to 21.72.
                    Dim a As Single = Rozmiar * 0.29F, b As Single = Rozmiar - 2
                    g.FillPolygon(Brushes.Red, {New PointF(a, 1), New PointF(b - a + 1, 1), New PointF(b, a), New PointF(b, b - a + 1),
                                                New PointF(b - a + 1, b), New PointF(a, b), New PointF(1, b - a + 1), New PointF(1, a)})
                    Using p As New Pen(Color.White, 4 * s)
                        ' A horizontal bar across the middle, from 8*s to 24*s.
                        g.DrawLine(p, 8 * s, Rozmiar / 2.0F, 24 * s, Rozmiar / 2.0F)
                    End Using
                Case Rodzaj_Ikony.Zatwierdz
                    Using p As New Pen(Color.ForestGreen, 4 * s)
                        ' The three points form a tick: down to the low point, then up to the
                        ' right.
                        g.DrawLines(p, {New PointF(6 * s, 17 * s), New PointF(13 * s, 24 * s), New PointF(26 * s, 8 * s)})
                    End Using
            End Select
        End Using
        ' Like the combined images, the bitmap belongs to the caller.
        Return bmp
    End Function

    Private Sub Znak(ByVal g As Graphics, ByVal Tekst As String, ByVal r As Rectangle)
        ' The font is half the rectangle's height, at least 6, and measured in pixels so it scales
        ' with Rozmiar; a rectangle 29 high gives 14.5 px.
        Using f As New Font(FontFamily.GenericSansSerif, Math.Max(6.0F, r.Height * 0.5F), FontStyle.Bold, GraphicsUnit.Pixel)
            Using sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                ' The sign is centred both across and down inside r.
                g.DrawString(Tekst, f, Brushes.White, r, sf)
            End Using
        End Using
    End Sub

#End Region

End Module
