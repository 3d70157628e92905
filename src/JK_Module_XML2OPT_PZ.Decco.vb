' Turns one XML invoice string into the shared JK_Dokument. Header and seller fields are copied
' from the FAKTURA element, and each POZYCJA becomes an InvoiceLine that is added to the document
' while net and VAT totals are summed. When price indexing is switched on in the registry, lines
' whose product code is on the configured list are not added. Their net amount is instead spread
' over the prices of the remaining positions, followed by a final cent correction. The finished
' document is appended to JK_Dokumenty and the Form1 buttons are enabled, while any failure clears
' JK_Dokument and returns False.
Imports System.Xml
Imports JK_Bibliotekax_4

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' Returns True after a successful parse. With Czy_Test it instead returns whether at least one
    ''' line was added, and it suppresses the error dialogs. The document is filled in place on the
    ''' module-level JK_Dokument rather than created here. The registry reads before the Try are
    ''' outside both handlers, so their errors reach the caller.
    ''' </summary>
    Public Function Decco_S_A_(dok As String, Optional Czy_Test As Boolean = False) As Boolean

        ' Set only when a line reaches DodajPozycje; it becomes the result in test mode.
        Dim Czy_Dodano_pozycje As Boolean = False

        Dim indeksować_CENY = False
        ' Indexing is on only when the registry value reads TAK, in any letter case.
        If JK_Rejestry.Rejestr_Odczytaj("Czy indeksować ceny", False).ToString.Trim.ToUpper = "TAK" Then indeksować_CENY = True
        Dim l_Kody_Indeksowane As New List(Of String)
        l_Kody_Indeksowane.AddRange(JK_Rejestry.Rejestr_Odczytaj("Kody towarów którymi indeksujemy ceny", False).ToString.Trim.Split(";"c))
        ' Codes are trimmed and upper-cased once here, so each Contains check below compares
        ' against KodTowaru normalized the same way.
        For idx As Integer = 0 To l_Kody_Indeksowane.Count - 1
            l_Kody_Indeksowane(idx) = l_Kody_Indeksowane(idx).Trim.ToUpper
        Next

        Try
            Dim Dokument_XML = New XmlDocument
            ' A malformed string fails here and goes to the outer Catch; errors after loading go
            ' to the inner one.
            Dokument_XML.LoadXml(dok)

            Try

                ' An XML document has at most one element child, the root, so one call reads at
                ' most one FAKTURA invoice. Declarations and other non-element nodes are skipped
                ' by the TypeOf test.
                For Each head In Dokument_XML
                    If TypeOf head Is XmlElement Then
                        If head.Name.ToUpper = "FAKTURA".ToUpper Then

                            ' Running totals for this invoice: net over every line including
                            ' indexed ones, VAT over every line, and the net of indexed lines that
                            ' is later spread over the others.
                            Dim suma_NETTO_Pozycji As Double = 0
                            Dim VAT = 0.0
                            Dim Do_Indeksacji_VAT = 0.0
                            Dim Do_Indeksacji_Netto = 0.0
                            Dim suma_Ilosci As Double = 0.0

                            ' Each child is cast to XmlElement, so the invoice is expected to hold
                            ' only element children; names are matched case-insensitively.
                            For Each element As XmlElement In head
                                Select Case element.Name.ToUpper
                                    Case "DATA".ToUpper()
                                        ' The single DATA value serves as both issue date and sale
                                        ' date.
                                        JK_Dokument.Naglowek.DataWystawienia = element.InnerText.Trim()
                                        JK_Dokument.Naglowek.DataSprzedazy = element.InnerText.Trim()
                                    Case "NUMER".ToUpper()
                                        JK_Dokument.Naglowek.NumerObcy = element.InnerText.Trim()
                                    Case "TerminPlatnosci".ToUpper()
                                        JK_Dokument.Naglowek.Termin = element.InnerText.Trim()
                                    Case "Waluta".ToUpper()
                                        JK_Dokument.Naglowek.Waluta = element.InnerText.Trim()
                                    Case "Forma_platnosci".ToUpper()
                                        ' The payment form is fixed to przelew whatever the
                                        ' element contains.
                                        JK_Dokument.Naglowek.FormaPlat = "przelew"
                                    Case "Kwota".ToUpper()
                                        ' Dots become commas here and in the amounts below, so the
                                        ' text reads as a decimal under a culture whose decimal
                                        ' separator is a comma.
                                        JK_Dokument.Naglowek.RazemBrutto = element.InnerText.Trim.Replace(".", ",")


                                    Case "Kontrahenci".ToUpper()
                                        For Each ele As XmlElement In element
                                            ' Only the SPRZEDAWCA party is read; any other party
                                            ' under Kontrahenci is ignored.
                                            If ele.Name.ToUpper = "SPRZEDAWCA".ToUpper Then
                                                For Each ee As XmlElement In ele
                                                    Select Case ee.Name.ToUpper
                                                        Case "NAZWA".ToUpper()
                                                            JK_Dokument.Naglowek.Podmiot.Nazwa = ee.InnerText.Trim()
                                                        Case "ADRES".ToUpper()
                                                            For Each aa As XmlElement In ee
                                                                Select Case aa.Name.ToUpper
                                                                    Case "Ulica".ToUpper()
                                                                        JK_Dokument.Naglowek.Podmiot.Adres = aa.InnerText.Trim()
                                                                    Case "Miejscowosc".ToUpper()
                                                                        JK_Dokument.Naglowek.Podmiot.Miasto = aa.InnerText.Trim()
                                                                    Case "KodPocztowy".ToUpper()
                                                                        JK_Dokument.Naglowek.Podmiot.KodPocztowy = aa.InnerText.Trim()
                                                                End Select
                                                            Next
                                                        Case "NIP".ToUpper()
                                                            ' Spaces and dashes are stripped before the tax
                                                            ' number is stored.
                                                            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(ee.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                        Case Else
                                                            oo()
                                                    End Select
                                                Next
                                            End If
                                        Next

                                    Case "POZYCJE".ToUpper()
                                        For Each ele As XmlElement In element
                                            If ele.Name.ToUpper = "POZYCJA".ToUpper Then
                                                ' A fresh line is created per POZYCJA, and its
                                                ' fields fill in the order the child elements
                                                ' appear, which matters for the checks below.
                                                Dim Pozycja As New InvoiceLine

                                                For Each poz As XmlElement In ele
                                                    Select Case poz.Name.ToUpper
                                                        Case "ILOSC".ToUpper()
                                                            Pozycja.Ilosc = poz.InnerText.Trim.Replace(".", ",")
                                                        Case "JM".ToUpper()
                                                            Pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(poz.InnerText.Trim(), DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                        Case "Kod".ToUpper()
                                                            Pozycja.KodTowaru = poz.InnerText.Trim
                                                        Case "NAZWA".ToUpper()
                                                            Pozycja.Nazwa = poz.InnerText.Trim()
                                                        Case "Stawka".ToUpper()
                                                            ' Round-tripping through Double normalizes the rate
                                                            ' text; for example 23.00 becomes 23,00, then 23,
                                                            ' then the string 23.
                                                            Pozycja.StawkaVAT = CStr(CDbl(poz.InnerText.Trim.Replace(".", ",")))
                                                            Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)

                                                        Case "Podatek".ToUpper()
                                                            ' The indexed-code check uses KodTowaru as already
                                                            ' read, so Kod must precede Podatek and Netto within
                                                            ' the line. VAT from every line, indexed or not,
                                                            ' still goes into the invoice VAT total.
                                                            If indeksować_CENY AndAlso l_Kody_Indeksowane.Contains(Pozycja.KodTowaru.Trim.ToUpper) Then
                                                                Do_Indeksacji_VAT += poz.InnerText.Trim.Replace(".", ",")
                                                            End If
                                                            VAT += poz.InnerText.Trim.Replace(".", ",")
                                                        Case "Netto".ToUpper()
                                                            ' An indexed line gets no price; its net is set
                                                            ' aside for spreading. Other lines get a unit price
                                                            ' of net over quantity to 2 places, so ILOSC must
                                                            ' come first; for example, net 10.00 over 3 units
                                                            ' gives 3.33.
                                                            If indeksować_CENY AndAlso l_Kody_Indeksowane.Contains(Pozycja.KodTowaru.Trim.ToUpper) Then
                                                                Do_Indeksacji_Netto += poz.InnerText.Trim.Replace(".", ",")
                                                            Else
                                                                Pozycja.Cena = Math.Round(poz.InnerText.Trim.Replace(".", ",") / Pozycja.Ilosc, 2, MidpointRounding.AwayFromZero)
                                                                suma_Ilosci += Pozycja.Ilosc
                                                            End If
                                                            ' The invoice net includes indexed lines, so after
                                                            ' indexing the remaining positions must carry that
                                                            ' whole amount.
                                                            suma_NETTO_Pozycji += poz.InnerText.Trim.Replace(".", ",")

                                                        Case "ORDER_REFERENCE".ToUpper()
                                                            For Each pp As XmlElement In poz
                                                                Select Case pp.Name.ToUpper
                                                                    Case "LINE_ITEM_ID".ToUpper
                                                                        Pozycja.LP = pp.InnerText.Trim.Replace(".", ",")
                                                                End Select
                                                            Next
                                                        Case Else
                                                            oo()

                                                    End Select
                                                Next

                                                ' The same code check decides the line's fate.
                                                ' Indexed lines are left out of the document, and
                                                ' all others are added and mark the call as having
                                                ' added a position.
                                                If indeksować_CENY AndAlso l_Kody_Indeksowane.Contains(Pozycja.KodTowaru.Trim.ToUpper) Then
                                                    'pozycja do pominięcia
                                                    oo()
                                                Else
                                                    JK_Dokument.DodajPozycje(Pozycja)
                                                    Czy_Dodano_pozycje = True
                                                End If

                                            End If
                                        Next

                                End Select
                            Next

                            ' Totals are rounded to 2 places half away from zero, so 0.125 becomes
                            ' 0.13.
                            JK_Dokument.Naglowek.RazemNetto = Math.Round(suma_NETTO_Pozycji, 2, MidpointRounding.AwayFromZero)
                            JK_Dokument.Naglowek.RazemVAT = Math.Round(VAT, 2, MidpointRounding.AwayFromZero)

                            ' Runs only when some indexed net was met, and raises each position's
                            ' price by its share of that net.
                            If Do_Indeksacji_Netto <> 0 Then
                                Module_Form_Status.Form_Status_Dodaj_Opis_Debug("Korekta cen o Indeksację...", False, "", False)
                                Module_Form_Status.Form_Status_Dodaj_Opis_Debug("Razem netto: " + Format$(JK_Dokument.Naglowek.RazemNetto, "### ### ##0.00"), False, "", False)

                                Dim sumaNETTO_pozycji_po_indeksacji As Double = 0
                                For ind = 0 To JK_Dokument.Pozycje.Length - 1

                                    Dim pozyc = JK_Dokument.Pozycje(ind)
                                    ' Each position's share is its value (quantity times price) as
                                    ' a percentage of the non-indexed net, rounded to one decimal,
                                    ' and it receives that share of the indexed net spread per
                                    ' unit. Example: with non-indexed net 100 and indexed net 10,
                                    ' a position of 2 at 15.00 is 30.0 percent. It gets 3.0000,
                                    ' which is 1.5 per unit, so its price becomes 16.5000 and it
                                    ' adds 33.00 to the new sum.
                                    Dim Udzial_proc As Double = Math.Round(pozyc.Ilosc * pozyc.Cena * 100 / (suma_NETTO_Pozycji - Do_Indeksacji_Netto), 1, MidpointRounding.AwayFromZero)
                                    Dim Kwota_Udzialu As Double = Math.Round(Udzial_proc / 100 * Do_Indeksacji_Netto, 4, MidpointRounding.AwayFromZero)
                                    Dim Kwota_Jednostkowa = Kwota_Udzialu / pozyc.Ilosc
                                    Dim Cena_z_Dodatkiem = Math.Round(pozyc.Cena + Kwota_Jednostkowa, 4, MidpointRounding.AwayFromZero)
                                    Module_Form_Status.Form_Status_Dodaj_Opis_Debug("    pozycja: " + pozyc.KodTowaru + " cena: " + Format$(pozyc.Cena, "### ### ##0.0000") + " wartość dodana: " + Format$(Math.Round(Kwota_Jednostkowa, 4, MidpointRounding.AwayFromZero), "### ### ##0.0000") + " cena łączna: " + Format$(Math.Round(Cena_z_Dodatkiem, 4, MidpointRounding.AwayFromZero), "### ### ##0.0000"), False, "", False)
                                    pozyc.Cena = Math.Round(Cena_z_Dodatkiem, 4, MidpointRounding.AwayFromZero)
                                    sumaNETTO_pozycji_po_indeksacji += Math.Round(pozyc.Cena * pozyc.Ilosc, 2, MidpointRounding.AwayFromZero)

                                    ' Writing pozyc back keeps the new price even if InvoiceLine
                                    ' is a value type, where pozyc would be a separate copy.
                                    JK_Dokument.Pozycje(ind) = pozyc

                                Next

                                ' Shares are rounded to 0.1 percent and line totals to cents, so
                                ' the new sum can miss RazemNetto; the gap is then put on a single
                                ' position.
                                If sumaNETTO_pozycji_po_indeksacji <> JK_Dokument.Naglowek.RazemNetto Then

                                    Module_Form_Status.Form_Status_Dodaj_Opis_Debug("     korekta groszy z zaokrągleń - pozostało groszy: " + Format$(Math.Abs(sumaNETTO_pozycji_po_indeksacji - JK_Dokument.Naglowek.RazemNetto), "### ### ##0.00"), False, "", False)
                                    Module_Form_Status.Form_Status_Dodaj_Opis_Debug("     kwota zostanie dopisana do ceny pozycji o najmniejszej ilości.", False, "", False)
                                    Dim index = 0
                                    Dim min_ilosc_w_stawce As Double = Double.MaxValue
                                    ' The strict less-than keeps the first position on ties. With
                                    ' the smallest quantity, the per-unit rounding to cents,
                                    ' multiplied back by that quantity, moves the line total least
                                    ' away from the gap.
                                    For i = 0 To JK_Dokument.Pozycje.Length - 1
                                        Dim pozyc = JK_Dokument.Pozycje(i)
                                        If pozyc.Ilosc < min_ilosc_w_stawce Then
                                            min_ilosc_w_stawce = pozyc.Ilosc
                                            index = i
                                        End If
                                    Next
                                    Dim pozycja_do_poprawy = JK_Dokument.Pozycje(index)
                                    ' The signed difference is spread over the quantity and rounded
                                    ' to 2 places before it is added, so a sum above RazemNetto lowers
                                    ' the price. Example: 0.03 over a quantity of 2 is 0.015, which
                                    ' rounds to 0.02 per unit.
                                    pozycja_do_poprawy.Cena = pozycja_do_poprawy.Cena + Math.Round((JK_Dokument.Naglowek.RazemNetto - sumaNETTO_pozycji_po_indeksacji) / pozycja_do_poprawy.Ilosc, 2, MidpointRounding.AwayFromZero)
                                    Module_Form_Status.Form_Status_Dodaj_Opis_Debug("     pozycja: " + pozycja_do_poprawy.KodTowaru + " cena podnisiona o groszy: " + Format$(Math.Round((JK_Dokument.Naglowek.RazemNetto - sumaNETTO_pozycji_po_indeksacji) / pozycja_do_poprawy.Ilosc, 2, MidpointRounding.AwayFromZero), "### ### ##0.00"), False, "", False)
                                    JK_Dokument.Pozycje(index) = pozycja_do_poprawy
                                End If
                                Module_Form_Status.Form_Status_Dodaj_Opis_Debug("Koniec korekty cen o Indeksację.", False, "", False)
                            End If

                            ' The document is appended only after all prices are final.
                            JK_Dokumenty.Add(JK_Dokument)
                        End If
                    End If
                Next

                ' The buttons are refreshed and enabled even when no FAKTURA element was found;
                ' the count shown is the number of positions in JK_Dokument.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim + vbNewLine + "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' IIf yields an Object that is converted back to Boolean. Outside test mode the
                ' result is True even when no line was added.
                Decco_S_A_ = IIf(Czy_Test, Czy_Dodano_pozycje, True)


            Catch ex As Exception
                ' Errors while reading the loaded invoice land here. The progress display is
                ' hidden, the dialog and button reset are skipped in test mode, and JK_Dokument is
                ' cleared so no half-built document remains.
                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Not Czy_Test Then
                    JK_Bibliotekax_4.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim()
                End If

                JK_Dokument = Nothing
                Decco_S_A_ = False
            End Try

        Catch ex As Exception
            ' Mirrors the inner handler but reports a structural error. It is reached when
            ' creating or loading the XML fails, or when the inner handler itself throws.
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Bibliotekax_4.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " + ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim()
            End If
            JK_Dokument = Nothing
            Decco_S_A_ = False
        End Try
    End Function

End Module
