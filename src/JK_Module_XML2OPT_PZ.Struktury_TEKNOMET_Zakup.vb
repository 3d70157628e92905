' Holds the structures of a purchase document and the function that fills them from an XLS
' workbook. TEKNOMET_Zakup_xls reads a header sheet and a lines sheet. For each header row it
' builds a new _Dokument in the shared JK_Dokument and attaches the line rows whose document
' number matches. Each document with at least one matching line row is appended to JK_Dokumenty.
' _Dokument and _Kontrahenci grow their arrays one element per add, and an InvoiceLine field can
' later be set by name through reflection, found by its Mapowania_DGV_RowID.
Imports JK_Bibliotekax_4

Partial Public Module JK_Module_XML2OPT_PZ
    ''' <summary>
    ''' One imported document: a header plus its lines. Pozycje stays Nothing until the first
    ''' DodajPozycje call.
    ''' </summary>
    Public Structure _Dokument
        Public Byl_juz_importowany As Boolean
        Public Naglowek As _Naglowek
        Public Pozycje() As InvoiceLine

        ''' <summary>
        ''' Appends a copy of the line, so later changes to the caller's variable do not reach the
        ''' stored one.
        ''' </summary>
        Public Sub DodajPozycje(Pozycja As InvoiceLine)
            If IsNothing(Pozycje) Then
                ' ReDim Preserve on a Nothing array creates it, here with one element at index 0.
                ReDim Preserve Pozycje(0)
            Else
                ' The upper bound is set to the old length, which adds exactly one slot. For
                ' example, length 3 becomes indices 0 to 3, and the new line goes to index 3.
                ReDim Preserve Pozycje(Pozycje.Length)
            End If
            Pozycje(Pozycje.Length - 1) = Pozycja
        End Sub

        ''' <summary>
        ''' Sets one public field, named by Zmienna, on the first line whose Mapowania_DGV_RowID
        ''' matches, and returns the updated line. If no line matches, the result is a default
        ''' InvoiceLine. Pozycje must not be Nothing, because the loop header sits outside the Try.
        ''' </summary>
        Public Function Pozycja_Ustaw_wartosc_pola(odszukaj_po_Mapowania_DGV_RowID As Integer, Zmienna As String, Wartosc As Object) As InvoiceLine
            Pozycja_Ustaw_wartosc_pola = Nothing

            For i As Integer = 0 To Pozycje.Length - 1
                If Pozycje(i).Mapowania_DGV_RowID = odszukaj_po_Mapowania_DGV_RowID Then
                    Try
                        ' InvoiceLine is a structure, so the line is boxed first.
                        ' FieldInfo.SetValue then changes the boxed object, not a temporary copy,
                        ' and the unboxed result is written back into the array.
                        Dim Kopia = CType(Pozycje(i), System.ValueType)
                        Dim Typ = Kopia.GetType()
                        Dim field As System.Reflection.FieldInfo = Typ.GetField(Zmienna)
                        ' An unknown field name makes GetField return Nothing, and the call
                        ' throws. That is reported through the catch below, and the loop goes on
                        ' to any later line with the same row ID.
                        field.SetValue(Kopia, Wartosc)
                        Pozycje(i) = CType(Kopia, InvoiceLine)
                        Pozycja_Ustaw_wartosc_pola = Pozycje(i)
                        Exit For
                    Catch ex As Exception
                        _Bledy_Obsluga_Komunikatow_Catch("Błąd (Pozycja_Ustaw_wartosc_pola)", ex)
                    End Try
                End If
            Next

        End Function

        ''' <summary>
        ''' Sets a public instance field of the document by name. The name must match exactly,
        ''' because a miss leaves field as Nothing and the SetValue call throws, outside any Try.
        ''' </summary>
        Public Sub SetValue(newFieldValue As Object, fieldName As String)
            Dim field As System.Reflection.FieldInfo = Me.GetType().GetField(fieldName, System.Reflection.BindingFlags.Public + System.Reflection.BindingFlags.Instance)
            ' The field is set on a copy of Me boxed as a ValueType, as in Pozycja_Ustaw_wartosc_pola,
            ' and the fields are then copied back from it.
            Dim Kopia As System.ValueType = Me
            field.SetValue(Kopia, newFieldValue)
            Dim Nowy As _Dokument = CType(Kopia, _Dokument)
            ' Every field is copied back one by one, so a field added to _Dokument must also be
            ' added here or its new value is lost.
            Byl_juz_importowany = Nowy.Byl_juz_importowany : Naglowek = Nowy.Naglowek : Pozycje = Nowy.Pozycje
        End Sub

    End Structure

    ''' <summary>
    ''' List of contractors with the same grow-by-one append as _Dokument.DodajPozycje.
    ''' </summary>
    Public Structure _Kontrahenci
        Public Kontrahenci() As _Kontrahent

        Public Sub DodajKontrahenta(Kontrahent As _Kontrahent)
            If IsNothing(Kontrahenci) Then
                ReDim Preserve Kontrahenci(0)
            Else
                ReDim Preserve Kontrahenci(Kontrahenci.Length)
            End If
            Kontrahenci(Kontrahenci.Length - 1) = Kontrahent
        End Sub

        ''' <summary>
        ''' Linear search by acronym, ignoring case and surrounding spaces, that returns the first
        ''' match, so for example " abc" matches "ABC". With no match the result is a default
        ''' _Kontrahent with KntID 0. Kontrahenci and every stored Akronim must be non-Nothing, or
        ''' the loop throws.
        ''' </summary>
        Public Function OddajKontrahenta_Akronim(KontrahentAkronim As String) As _Kontrahent

            OddajKontrahenta_Akronim = Nothing

            For Each Kontrahent As _Kontrahent In Kontrahenci
                If Kontrahent.Akronim.Trim.ToUpper = KontrahentAkronim.Trim.ToUpper Then
                    OddajKontrahenta_Akronim = Kontrahent
                    Exit For
                End If
            Next

        End Function

        ''' <summary>
        ''' Linear search for an exact KntID, returning the first match or a default _Kontrahent.
        ''' Kontrahenci must not be Nothing.
        ''' </summary>
        Public Function OddajKontrahenta_ID(KontrahentID As Integer) As _Kontrahent

            OddajKontrahenta_ID = Nothing

            For Each Kontrahent As _Kontrahent In Kontrahenci
                If Kontrahent.KntID = KontrahentID Then
                    OddajKontrahenta_ID = Kontrahent
                    Exit For
                End If
            Next

        End Function

    End Structure


    Public Structure _Naglowek

        Public TypDokumentu As Integer
        Public RodzajDokumentu As Integer
        Public DDf_Symbol As String

        ''' <summary>
        ''' Supplier data, filled from the header row's supplier columns.
        ''' </summary>
        Public Podmiot As Podmiot_Class
        Public Structure Podmiot_Class
            Public KntID As Integer
            Public Nip As String
            Public NipKraj As String
            Public Akronim As String
            Public Nazwa As String
            Public Adres As String
            Public KodPocztowy As String
            Public Miasto As String

            ''' <summary>
            ''' Strips spaces and dashes, then splits off the country code that
            ''' JK_NIP.JK_NIP_oddaj_Kraj reports. Replace removes every occurrence of that code, not
            ''' just a leading one. For example, "PL 123-456-78-90" becomes "PL1234567890", and if
            ''' the code returned is "PL", Nip is "1234567890".
            ''' </summary>
            Public Sub Ustaw_NIP(_Nip As String)
                Dim nip_tmp As String = _Nip.Trim.Replace(" ", "").Replace("-", "")
                NipKraj = JK_NIP.JK_NIP_oddaj_Kraj(nip_tmp)
                If NipKraj.Trim <> "" Then
                    Nip = nip_tmp.Replace(NipKraj, "")
                Else
                    Nip = nip_tmp
                End If
            End Sub

        End Structure

        ''' <summary>
        ''' Recipient data. Its Ustaw_NIP follows the same steps as the supplier's.
        ''' </summary>
        Public Odbiorca As Odbiorca_Class
        Public Structure Odbiorca_Class
            Public KntID As Integer
            Public Nip As String
            Public NipKraj As String
            Public Akronim As String
            Public Nazwa As String
            Public Adres As String
            Public KodPocztowy As String
            Public Miasto As String

            Public Sub Ustaw_NIP(_Nip As String)
                Dim nip_tmp As String = _Nip.Trim.Replace(" ", "").Replace("-", "")
                NipKraj = JK_NIP.JK_NIP_oddaj_Kraj(nip_tmp)
                If NipKraj.Trim <> "" Then
                    Nip = nip_tmp.Replace(NipKraj, "")
                Else
                    Nip = nip_tmp
                End If
            End Sub
        End Structure

        Public DataSprzedazy As DateTime
        Public DataWystawienia As Date
        Public Termin As Date
        Public NrDokumentu As String
        Public NumerObcy As String
        Public Waluta As String
        Public FormaPlat As String
        Public RazemNetto As Double
        Public RazemVAT As Double
        Public RazemBrutto As Double
    End Structure

    Public Structure _Kontrahent
        Public KntID As Integer
        Public Nip As String
        Public Akronim As String
        Public Nazwa As String
        Public Adres As String
        Public KodPocztowy As String
        Public Miasto As String
    End Structure

    Public Structure InvoiceLine
        Public LP As Integer
        Public Kod_u_Dostawcy As String
        Public KodTowaru As String
        Public Nazwa As String
        Public Ilosc As Double
        Public Cena As Double
        ''' <summary>
        ''' Nullable, so a line can have no value at all rather than zero.
        ''' </summary>
        Public Wartosc As Double?
        Public Waluta As String
        Public StawkaVAT As String
        Public FlagaVAT As Integer
        Public JM As String
        Public Przelicznik As String
        Public Opis As String
        Public EAN As String
        Public NrKatalogowy As String
        Public PKWIU As String

        Public Mapowania_Typ As Integer
        Public Mapowania_Wartosc_Plik As String
        Public Mapowania_Wartosc_OPT As String
        ''' <summary>
        ''' Key used by Pozycja_Ustaw_wartosc_pola to find the line to change.
        ''' </summary>
        Public Mapowania_DGV_RowID As Integer

        Public Grupa As String
        Public GrupaID As Integer
        Public FormatCalkowity As Integer
        Public MPP As Integer
        Public STATUS As String
        Public STATUS_Mapowanie As String

    End Structure

    ''' <summary>
    ''' Imports every purchase document in the workbook into JK_Dokumenty. Documents are appended,
    ''' and the list is not cleared here. The function returns False on any error, having shown a
    ''' message unless Czy_Test is set.
    ''' </summary>
    Public Function TEKNOMET_Zakup_xls(_FileName As String, Optional Czy_Test As Boolean = False) As Boolean
        TEKNOMET_Zakup_xls = False

        Try

            Dim Dokument_Naglowek As New DataTable
            ' The last argument is 5 in demo mode and -1 otherwise, and is the same for both
            ' sheets.
            Dokument_Naglowek = JK_Bibliotekax_4.JK_Funkcje_Plikow.JK_Plik_XLS_to_DataTable(_FileName,
                  "Nagłówek zakupu", JK_CRC32_Module._Encoding_Enum.UTF_16LE, True, 3, False, CInt(IIf(Module_JK_Licencja._Czy_Wersja_Demo, 5, -1)))

            Dim Dokument_Wiersze As New DataTable
            Dokument_Wiersze = JK_Bibliotekax_4.JK_Funkcje_Plikow.JK_Plik_XLS_to_DataTable(_FileName,
                  "Wiersz zakupu", JK_CRC32_Module._Encoding_Enum.UTF_16LE, True, 3, False, CInt(IIf(Module_JK_Licencja._Czy_Wersja_Demo, 5, -1)))

            Dim Dokument_Wiersze_filtred As New DataTable

            ' Header row 0 is skipped by the loop, so at least two rows are needed. With 2 rows,
            ' one document is built from row 1. Fewer rows fall through to the generic decoding
            ' error below.
            If Dokument_Naglowek.Rows.Count > 1 Then
                Try
                    Dim DodawanieAuto_Kontrahenta As Boolean = False
                    Dim Dokument_Pozycja_pusta As New InvoiceLine

                    ' Each header row gives a new JK_Dokument. Any exception in a row, such as
                    ' CStr on a DBNull cell, ends the whole import through the catch below.
                    For i As Integer = 1 To Dokument_Naglowek.Rows.Count - 1
                        Dim dGUSNaglowki As DataRow = Dokument_Naglowek.Rows(i)

                        JK_Dokument = New _Dokument
                        JK_Dokument.Naglowek.DataWystawienia = JK_Data_Parse(CStr(dGUSNaglowki("Data dokumentu"))).Value
                        JK_Dokument.Naglowek.DataSprzedazy = JK_Data_Parse(CStr(dGUSNaglowki("Data dokumentu"))).Value
                        JK_Dokument.Naglowek.NumerObcy = CStr(dGUSNaglowki("Nr dok# zewn# JPK"))
                        JK_Dokument.Naglowek.Waluta = CStr(dGUSNaglowki("Kod waluty"))

                        ' A blank or null due date leaves Termin at the default Date value.
                        If Not IsDBNull(dGUSNaglowki("Termin płatności")) AndAlso dGUSNaglowki("Termin płatności").ToString.Trim <> "" Then
                            JK_Dokument.Naglowek.Termin = JK_Data_Parse(CStr(dGUSNaglowki("Termin płatności"))).Value
                        End If

                        JK_Dokument.Naglowek.FormaPlat = CStr(dGUSNaglowki("Kod warunków płatności"))
                        JK_Dokument.Naglowek.NrDokumentu = CStr(dGUSNaglowki("Nr"))  ' Numer faktury LANVILIO
                        ' DDf_Symbol is the text before the first "/", for example "FZ" from
                        ' "FZ/12/2024". With no "/" it is the whole number.
                        JK_Dokument.Naglowek.DDf_Symbol = JK_Dokument.Naglowek.NrDokumentu.Split("/"c)(0)

                        JK_Dokument.Naglowek.RodzajDokumentu = 301000
                        JK_Dokument.Naglowek.TypDokumentu = 301

                        JK_Dokument.Naglowek.Podmiot.Akronim = CStr(dGUSNaglowki("Nr dostawcy (zakup)"))
                        ' A space always joins the two parts, so a blank second part leaves a
                        ' trailing space.
                        JK_Dokument.Naglowek.Podmiot.Nazwa = dGUSNaglowki("Nazwa odbiorcy płatności") & " " & dGUSNaglowki("Nazwa 2 odbiorcy płatności")
                        JK_Dokument.Naglowek.Podmiot.Adres = dGUSNaglowki("Adres odbiorcy płatności") & " " & dGUSNaglowki("Adres 2 odbiorcy płatności")
                        JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(CStr(dGUSNaglowki("Nip")))

                        ' koniec budowania obiektu KONTRAHENT

                        JK_Dokument.Naglowek.Odbiorca.Akronim = CStr(dGUSNaglowki("Nr odbiorcy płatności"))
                        JK_Dokument.Naglowek.Odbiorca.Nazwa = dGUSNaglowki("Nazwa odbiorcy dostawy") & " " & dGUSNaglowki("Nazwa 2 odbiorcy dostawy")
                        JK_Dokument.Naglowek.Odbiorca.Adres = dGUSNaglowki("Adres dostawy") & " " & dGUSNaglowki("Adres 2 dostawy")

                        ' koniec budowania obiektu KONTRAHENT

                        ' rozpoczecie budowanie obiektu DOKUMENT
                        Dim rowsWiersze() As DataRow = Dokument_Wiersze.Select("[Nr dokumentu] = '" & JK_Dokument.Naglowek.NrDokumentu.Replace("'", "''") & "' ")
                        If rowsWiersze.Length > 0 Then

                            Dokument_Wiersze_filtred = rowsWiersze.CopyToDataTable

                            For iWiersz As Integer = 0 To Dokument_Wiersze_filtred.Rows.Count - 1
                                Dim dGUSWiersze As DataRow = Dokument_Wiersze_filtred.Rows(iWiersz)

                                ' The quantity text compared with 0 is converted by the current
                                ' culture after "." is turned into ",". Lines with zero quantity
                                ' are skipped. A document whose lines are all zero is still added,
                                ' with Pozycje left Nothing.
                                If Not dGUSWiersze("Ilość").ToString.Trim.Replace(".", ",") = 0 Then
                                    ' Structure assignment copies, so each line starts from
                                    ' default values.
                                    Dim Dokument_Pozycja As InvoiceLine = Dokument_Pozycja_pusta
                                    Dokument_Pozycja.JM = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(dGUSWiersze("Jednostka miary").ToString.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR")
                                    Dokument_Pozycja.Ilosc = dGUSWiersze("Ilość").ToString.Trim.Replace(".", ",")

                                    Dokument_Pozycja.Cena = dGUSWiersze("Bezpośr# koszt jedn#").ToString.Trim.Replace(".", ",")

                                    ' zbuduj pozycję i dodaj do dokumentu
                                    Dokument_Pozycja.Nazwa = dGUSWiersze("Nr").ToString.Trim
                                    Dokument_Pozycja.KodTowaru = dGUSWiersze("Typ").ToString.Trim
                                    Dim VAT As Double = -1
                                    ' A rate of 0 becomes -1, and any other rate is rounded to a
                                    ' whole number, so "23.00" gives 23. Math.Round rounds halves
                                    ' to even, so 22.5 gives 22.
                                    If Not dGUSWiersze("VAT (%)").ToString.Trim.Replace(".", ",") = 0 Then VAT = Math.Round(CDbl(dGUSWiersze("VAT (%)").ToString.Trim.Replace(".", ",")))
                                    ' The Double is stored as text, for example "23" or "-1".
                                    Dokument_Pozycja.StawkaVAT = VAT
                                    Dokument_Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Dokument_Pozycja.StawkaVAT)

                                    ' Any flag other than 2 resets the stored rate to "0", so the
                                    ' rate is kept only for flag 2.
                                    If Dokument_Pozycja.FlagaVAT <> 2 Then Dokument_Pozycja.StawkaVAT = 0
                                    JK_Dokument.DodajPozycje(Dokument_Pozycja)
                                End If
                            Next

                            ' Only documents with at least one matching row in the lines sheet
                            ' reach the list.
                            JK_Dokumenty.Add(JK_Dokument)
                        End If

                        ' Lets the form repaint between header rows during a long import.
                        My.Application.DoEvents()
                    Next

                    ' The count shown is the number of documents in JK_Dokumenty, including any
                    ' added by earlier calls.
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokumenty.Count
                    Form1.Button_Zapisz.Refresh()
                    Form1.Button_Zapisz.Enabled = True
                    Form1.Button_Porownaj_z_ZD.Enabled = True
                    Form1.Button_ZapiszDokumeny.Enabled = True

                    ' In test mode the result tells whether at least one document was read.
                    Return IIf(Czy_Test, JK_Dokumenty.Count > 0, True)

                Catch ex As Exception
                    ' Documents appended before the failing row stay in JK_Dokumenty. Only
                    ' JK_Dokument is cleared.
                    JK_Progres_Ukryj(JK_Progres)
                    If Not Czy_Test Then
                        JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Red,
                            JK_Funkcje_Graficzne._Ikona.Uwaga,
                            "Błąd dekodowania danych pliku XLS", ex.Message)
                        Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim
                    End If
                    JK_Dokument = Nothing
                    Return False
                End Try
            End If

            ' Reached only when the header sheet has fewer than two rows, because both branches
            ' inside the If return.
            JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Red,
                                JK_Funkcje_Graficzne._Ikona.Uwaga,
                                "Błąd dekodowania danych pliku XLS",
                                "Błąd dekodowania danych pliku XLS")
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        Catch ex As Exception
            ' Catches failures while loading either sheet or while counting header rows, before
            ' any document is built.
            JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Red,
                                  JK_Funkcje_Graficzne._Ikona.Uwaga,
                                  "Błąd struktury XLS",
                                  "Błąd struktury XLS " & ex.Message)

                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try

    End Function

End Module
