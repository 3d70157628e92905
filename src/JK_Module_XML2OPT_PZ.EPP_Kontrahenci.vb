' Reads the KONTRAHENCI section of a sectioned text file and turns each of its rows into a Podmiot
' with one address, collected in a Podmioty_Class. The function first takes the text before the
' first section header as the file's leading line and splits it on commas to choose a column
' layout. It then cuts out the section body and splits it into rows. Each row is rebuilt so that
' commas inside quoted values no longer separate columns, and its columns are mapped onto fields
' through a key-to-index dictionary and the module's mapowania_elementy helpers. That dictionary,
' built once from the leading line, is the only state the layout step and the row loop share.
Imports JK_Bibliotekax_4
Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' dok is the whole file text. The result holds one record per section row that reaches 30
    ''' comma elements, and no records when no row does.
    ''' </summary>
    Private Function EPP_Kontrahenci_Rozpoznaj(dok As String) As JK_Bibliotekax_4.JK_Struktury.Podmioty_Class
        ' The leading part ends just before the first header line, which is "[NAGLOWEK]", a line
        ' break and an opening quote. The text must contain one: without it the length passed to
        ' Mid is -1 and Mid raises. Line breaks are removed so that a leading line spread over
        ' several lines still splits into its comma parts.
        Dim zm_Naglowek As String = Mid(dok, 1, (InStr(dok, "[NAGLOWEK]" & vbNewLine & """", vbBinaryCompare) - 1)).Replace(vbNewLine, "").Replace(vbCr, "").Replace(vbLf, "")
        Dim zm_Naglowek_Czesci() As String = zm_Naglowek.Split(","c)
        Dim zm_start As Integer = Len(dok)
        Dim zm_end As Integer
        Dim zm_normalised As String
        Dim zm_Tekst As String
        Dim zm_Spaces As String
        Dim zm_Linie() As String
        Dim zm_Podmiot As JK_Bibliotekax_4.JK_Struktury.Podmiot

        ' znajdź sekcję KONTRAHENCI
        ' Without it zm_start stays Len(dok), so the cut below leaves no text.
        If InStr(dok, "[NAGLOWEK]" & vbNewLine & """KONTRAHENCI""", vbBinaryCompare) > 0 Then
            zm_start = InStr(dok, "[NAGLOWEK]" & vbNewLine & """KONTRAHENCI""", vbBinaryCompare) - 1
        End If
        ' zm_start is the header's 0-based offset, so this Mid begins on the header's last
        ' character, its closing quote. That stray quote lies before [ZAWARTOSC] and is cut away
        ' with the rest of the section's own header further down.
        dok = Mid(dok, zm_start + Len("[NAGLOWEK]" & vbNewLine & """KONTRAHENCI""")).Trim

        ' szukaj końca sekcji
        zm_end = 0
        ' grupy kontrahentów
        If InStr(dok, "[NAGLOWEK]" & vbNewLine & """GRUPYKONTRAHENTOW""", vbBinaryCompare) > 0 Then
            ' This list alone takes the first listed name found anywhere in the remainder, even
            ' past a nearer section, so the nearest header found after it sets the end.
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """GRUPYKONTRAHENTOW""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """CECHYKONTRAHENTOW""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """CECHYKONTRAHENTOW""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """TOWARY""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """TOWARY""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """CENNIK""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """CENNIK""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """GRUPYTOWAROW""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """GRUPYTOWAROW""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """CECHYTOWAROW""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """CECHYTOWAROW""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """PRACOWNICY""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """PRACOWNICY""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """URZEDY""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """URZEDY""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """IDENTYFIKATORYPLATNOSCI""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """IDENTYFIKATORYPLATNOSCI""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """DATYZAKONCZENIA""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """DATYZAKONCZENIA""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """NUMERYIDENTYFIKACYJNENABYWCOW""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """NUMERYIDENTYFIKACYJNENABYWCOW""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """PRZYCZYNYKOREKT""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """PRZYCZYNYKOREKT""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """DODATKOWEKONTRAHENTOW""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """DODATKOWEKONTRAHENTOW""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """DODATKOWETOWAROW""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """DODATKOWETOWAROW""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """DOKUMENTYFISKALNEVAT""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """DOKUMENTYFISKALNEVAT""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """OPLATYDODATKOWE""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """OPLATYDODATKOWE""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """OPLATYSPECJALNE""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """OPLATYSPECJALNE""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """WYMAGALNOSCMPP""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """WYMAGALNOSCMPP""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """TOWARYKODYCN""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """TOWARYKODYCN""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """TOWARYGRUPYJPKVAT""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """TOWARYGRUPYJPKVAT""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """DOKUMENTYZNACZNIKIJPKVAT""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """DOKUMENTYZNACZNIKIJPKVAT""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """DOSTAWYMARZOWEDLAFM""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """DOSTAWYMARZOWEDLAFM""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """OPLATACUKROWA""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """OPLATACUKROWA""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """SPECYFIKACJATOWAROWAWSTO""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """SPECYFIKACJATOWAROWAWSTO""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """PLATNOSCI""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """PLATNOSCI""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """INFORMACJEWSTO""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """INFORMACJEWSTO""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """STAWKIVATZAGRANICZNE""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """STAWKIVATZAGRANICZNE""", vbBinaryCompare) - 1

        ElseIf InStr(dok, "[NAGLOWEK]" & vbNewLine & """DATYUJECIAKOREKT""", vbBinaryCompare) > 0 Then
            zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """DATYUJECIAKOREKT""", vbBinaryCompare) - 1

        End If
        ' The section ends at the nearest following header of any name, or at the end of the text.
        zm_end = InStr(dok, "[NAGLOWEK]" & vbNewLine & """", vbBinaryCompare) - 1
        ' InStr returns 0 when no header follows, which gives -1, and the whole remainder then
        ' counts as the section. With the next header at position 120, zm_end is 119 and exactly
        ' the 119 characters before it are kept.
        If zm_end < 0 Then zm_end = Len(dok)

        ' pobierz tylko zawartość sekcji
        zm_Tekst = Mid(dok, 1, zm_end).Trim

        ' If [ZAWARTOSC] is absent, InStr gives 0 and Mid starts at character 11, the marker's
        ' length, so the first ten characters are dropped instead of nothing.
        zm_Tekst = Mid(zm_Tekst, InStr(zm_Tekst, "[ZAWARTOSC]") + Len("[ZAWARTOSC]")).Trim
        ' A CR CR LF run is first joined into a single space, so afterwards only a plain CR LF
        ' separates rows. For example, a, CR CR LF, b, CR LF, c becomes the rows "a b" and "c".
        zm_Spaces = vbCr & vbCr & vbLf
        zm_Linie = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Split(zm_Tekst, zm_Spaces, StringSplitOptions.None)
        zm_Tekst = Join(zm_Linie, " ")
        zm_Linie = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Split(zm_Tekst, vbCr & vbLf, StringSplitOptions.None)

        Dim zm_Podmioty As New JK_Bibliotekax_4.JK_Struktury.Podmioty_Class
        ' Maps a target field key to its 0-based column in the rebuilt row, with -1 for fields a
        ' layout has no column for. It is filled once here and read for every row.
        Dim Słownik_Pola_idx As New Dictionary(Of String, Integer)

        ' rozpoznaj układ kolumn na podstawie nagłówka pliku
        If zm_Naglowek_Czesci(0) = "[INFO]""1.05.1""" And (zm_Naglowek_Czesci(1) = "0" Or zm_Naglowek_Czesci(1) = "3") And zm_Naglowek_Czesci(3) = """IdoSell Shop""" Then
            Słownik_Pola_idx.Add("Adres.AdresDodatkowy", -1)
            Słownik_Pola_idx.Add("Adres.Email", 12)
            Słownik_Pola_idx.Add("Adres.Gmina", -1)
            Słownik_Pola_idx.Add("Adres.KodPocztowy", 5)
            Słownik_Pola_idx.Add("Adres.KontoBankowe", 26)
            Słownik_Pola_idx.Add("Adres.Kraj", 27)
            Słownik_Pola_idx.Add("Adres.Kraj_ISO", 28)
            Słownik_Pola_idx.Add("Adres.Miasto", 4)
            Słownik_Pola_idx.Add("Adres.NrDomu", -1)
            Słownik_Pola_idx.Add("Adres.NrLokalu", -1)
            Słownik_Pola_idx.Add("Adres.Poczta", -1)
            Słownik_Pola_idx.Add("Adres.Powiat", -1)
            Słownik_Pola_idx.Add("Adres.Telefon", 9)
            Słownik_Pola_idx.Add("Adres.Ulica", 6)
            Słownik_Pola_idx.Add("Adres.Wojewodztwo", -1)
            Słownik_Pola_idx.Add("Podmiot.Finalny", -1)
            Słownik_Pola_idx.Add("Podmiot.Kategoria", -1)
            Słownik_Pola_idx.Add("Podmiot.Kategoria_Opis", -1)
            Słownik_Pola_idx.Add("Podmiot.KntID", -1)
            Słownik_Pola_idx.Add("Podmiot.Kod", 1)
            Słownik_Pola_idx.Add("Podmiot.KontaBankowe", 26)
            Słownik_Pola_idx.Add("Podmiot.Nazwa_rozbij_na_123", 3)
            Słownik_Pola_idx.Add("Podmiot.NIP_rozbij_na_NIP_i_kraj", 7)
            Słownik_Pola_idx.Add("Podmiot.PESEL", -1)
            Słownik_Pola_idx.Add("Podmiot.Regon", 8)
        ElseIf zm_Naglowek_Czesci(0) = "[INFO]""1.11""" And (zm_Naglowek_Czesci(1) = "0" Or zm_Naglowek_Czesci(1) = "3") And zm_Naglowek_Czesci(3) = """Subiekt GT""" Then
            Słownik_Pola_idx.Add("Adres.AdresDodatkowy", -1)
            Słownik_Pola_idx.Add("Adres.Email", 12)
            Słownik_Pola_idx.Add("Adres.Gmina", -1)
            Słownik_Pola_idx.Add("Adres.KodPocztowy", 5)
            Słownik_Pola_idx.Add("Adres.KontoBankowe", 26)
            Słownik_Pola_idx.Add("Adres.Kraj", 27)
            Słownik_Pola_idx.Add("Adres.Kraj_ISO", 28)
            Słownik_Pola_idx.Add("Adres.Miasto", 4)
            Słownik_Pola_idx.Add("Adres.NrDomu", -1)
            Słownik_Pola_idx.Add("Adres.NrLokalu", -1)
            Słownik_Pola_idx.Add("Adres.Poczta", -1)
            Słownik_Pola_idx.Add("Adres.Powiat", -1)
            Słownik_Pola_idx.Add("Adres.Telefon", 9)
            Słownik_Pola_idx.Add("Adres.Ulica", 6)
            Słownik_Pola_idx.Add("Adres.Wojewodztwo", -1)
            Słownik_Pola_idx.Add("Podmiot.Finalny", -1)
            Słownik_Pola_idx.Add("Podmiot.Kategoria", -1)
            Słownik_Pola_idx.Add("Podmiot.Kategoria_Opis", -1)
            Słownik_Pola_idx.Add("Podmiot.KntID", -1)
            Słownik_Pola_idx.Add("Podmiot.Kod", 1)
            Słownik_Pola_idx.Add("Podmiot.KontaBankowe", 26)
            Słownik_Pola_idx.Add("Podmiot.Nazwa_rozbij_na_123", 3)
            Słownik_Pola_idx.Add("Podmiot.NIP_rozbij_na_NIP_i_kraj", 7)
            Słownik_Pola_idx.Add("Podmiot.PESEL", -1)
            Słownik_Pola_idx.Add("Podmiot.Regon", 8)
        Else
            ' For any other leading line the dictionary stays empty, and every row is then read
            ' with no keys in it.
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
        End If

        ' --- analiza danych kontrahentów ---
        Dim zm_Kontrahent_Pole As String
        Dim zm_Kontrahenci_Pola() As String

        For Each zm_normalised In zm_Linie

            ' A comma directly before a "," pair is dropped, so ,"," becomes "," before the split
            ' points are marked.
            zm_normalised = zm_normalised.ToString.Replace(","",""", """,""")
            ' Only commas touching a quote become ^, the split point. Commas between two unquoted
            ' values stay and are separated later by the final comma split. For 1,"AB, C","x",5
            ' this gives 1^"AB, C"^"x"^5, which splits into 1, "AB, C", "x" and 5.
            zm_normalised = zm_normalised.ToString.Replace(""",", """^").Replace(",""", "^""")
            zm_Kontrahenci_Pola = zm_normalised.ToString.Split("^"c)

            zm_normalised = ""
            Dim zm_Licznik_x As Integer = 0
            Dim zm_SB As New Text.StringBuilder
            For Each zm_Kontrahent_Pole In zm_Kontrahenci_Pola
                ' Inside a piece holding a quote, commas turn into spaces so the final comma split
                ' cannot cut the value. "AB, C" becomes "AB  C".
                If InStr(zm_Kontrahent_Pole, Chr(34)) > 0 Then
                    If InStr(zm_Kontrahent_Pole, ",") > 0 Then
                        zm_Kontrahent_Pole = zm_Kontrahent_Pole.Replace(",", " ")
                    End If
                End If
                ' Every piece gets a trailing comma, so the rebuilt row ends in one. The final
                ' split therefore yields one more element, an empty one, than there are fields.
                zm_SB.Append(zm_Kontrahent_Pole & ",")

                zm_Licznik_x += 1
                ' Every tenth piece lets Windows Forms process pending messages so the window
                ' keeps responding during long sections. The counter restarts for each row because
                ' it is declared inside the loop.
                If zm_Licznik_x >= 10 Then
                    zm_Licznik_x = 0
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next

            zm_normalised = zm_SB.ToString
            ' Quotes are removed only after the comma handling, since until then they mark which
            ' pieces to protect. In the running example the row becomes 1,AB  C,x,5, and splits
            ' into five elements, the last one empty.
            zm_normalised = zm_normalised.ToString.Replace(Chr(34), "")
            zm_normalised = zm_normalised.Trim

            ' Any CR still inside a value becomes a space and any LF is dropped before the row is
            ' cut into columns.
            Dim przetwarzaj_Kolumny() As String = zm_normalised.Replace(vbCr, " ").Replace(vbLf, "").Split(","c)

            ' A fresh Podmiot is made for every row, but only rows passing the length test below
            ' are added to the result.
            zm_Podmiot = New JK_Struktury.Podmiot

            Try
                ' The highest column either layout uses is 28. Shorter rows, such as a blank last
                ' line, add no record.
                If przetwarzaj_Kolumny.Length >= 30 Then
                    ' The address is filled through the dictionary keys, typed as the entity's own
                    ' address, and only then attached to the Podmiot.
                    Dim _Adres As New JK_Bibliotekax_4.JK_Struktury.Adresy_Class.Adres

                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.AdresDodatkowy, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.AdresDodatkowy")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Email, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Email")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Gmina, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Gmina")
                    ' Both Guid fields are set to Nothing here rather than read from any column.
                    _Adres.Guid = Nothing
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.KodPocztowy, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.KodPocztowy")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.KontoBankowe, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.KontoBankowe")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Kraj, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Kraj")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Kraj_ISO, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Kraj_ISO")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Miasto, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Miasto")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.NrDomu, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.NrDomu")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.NrLokalu, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.NrLokalu")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Poczta, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Poczta")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Powiat, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Powiat")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Telefon, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Telefon")
                    _Adres.TypAdresu = JK_Bibliotekax_4.JK_Struktury.Adresy_Class.Adres._TypAdresu.Adres_Podmiotu
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Ulica, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Ulica")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(_Adres.Wojewodztwo, przetwarzaj_Kolumny, Słownik_Pola_idx, "Adres.Wojewodztwo")
                    zm_Podmiot.Adresy_Class.Adres_AddNew(_Adres)

                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(zm_Podmiot.Finalny, przetwarzaj_Kolumny, Słownik_Pola_idx, "Podmiot.Finalny")
                    zm_Podmiot.Guid = Nothing
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(zm_Podmiot.Kategoria, przetwarzaj_Kolumny, Słownik_Pola_idx, "Podmiot.Kategoria")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(zm_Podmiot.Kategoria_Opis, przetwarzaj_Kolumny, Słownik_Pola_idx, "Podmiot.Kategoria_Opis")

                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(zm_Podmiot.KntID, przetwarzaj_Kolumny, Słownik_Pola_idx, "Podmiot.KntID")
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(zm_Podmiot.Kod, przetwarzaj_Kolumny, Słownik_Pola_idx, "Podmiot.Kod")

                    ' Bank account, name and NIP index the row directly with whatever index the
                    ' lookup returns, so their keys must point to a column present in the row. The
                    ' trimmed value is handed to the Podmiot's own methods.
                    zm_Podmiot.KontaBankowe_AddNew(przetwarzaj_Kolumny(JK_Module_XML2OPT_PZ.mapowania_elementy_oddaj_byKEY(Słownik_Pola_idx, "Podmiot.KontaBankowe")).Trim)

                    'NazwaPodmiotu1, NazwaPodmiotu2, NazwaPodmiotu3	
                    zm_Podmiot.Nazwa_rozbij_na_123(przetwarzaj_Kolumny(JK_Module_XML2OPT_PZ.mapowania_elementy_oddaj_byKEY(Słownik_Pola_idx, "Podmiot.Nazwa_rozbij_na_123")).Trim)
                    'NIP, KrajPodmiotu
                    zm_Podmiot.NIP_rozbij_na_NIP_i_kraj(przetwarzaj_Kolumny(JK_Module_XML2OPT_PZ.mapowania_elementy_oddaj_byKEY(Słownik_Pola_idx, "Podmiot.NIP_rozbij_na_NIP_i_kraj")).Trim)
                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(zm_Podmiot.PESEL, przetwarzaj_Kolumny, Słownik_Pola_idx, "Podmiot.PESEL")

                    ' Every record is typed as Firma; no column decides it.
                    zm_Podmiot.PodmiotTyp = JK_Bibliotekax_4.JK_Struktury.Podmiot._PodmiotTyp.Firma

                    JK_Module_XML2OPT_PZ.mapowania_elementy_USTAW_byKEY(zm_Podmiot.Regon, przetwarzaj_Kolumny, Słownik_Pola_idx, "Podmiot.Regon")
                Else
                    JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                End If
                JK_Bibliotekax_4.Module_JK_Funkcje.oo()
            Catch ex As Exception
                JK_Bibliotekax_4.Module_JK_Funkcje.oo()
            End Try

            ' wstaw rekord
            If przetwarzaj_Kolumny.Length >= 30 Then zm_Podmioty.AddNew(zm_Podmiot)
        Next

        ' When the section is missing, the cut leaves empty text, no row reaches 30 elements, and
        ' an empty collection is returned.
        EPP_Kontrahenci_Rozpoznaj = zm_Podmioty

    End Function

End Module
