' Imports supplier invoices from two export formats into shared module state. One format is an XML
' file holding goods, contractors and invoices; the other is a fixed-column text file holding a
' single invoice. Both parsers fill the module-level JK_Dokument, append finished invoices to
' JK_Dokumenty, then relabel and enable the form's import buttons. The XML reader starts every
' invoice from the JK_Dokument the caller seeded, while the text reader adds rows to JK_Dokument
' directly. On an exception either parser hides the progress indicator, shows an error dialog
' unless in test mode, sets JK_Dokument to Nothing and returns False.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury
Imports System.Runtime.CompilerServices
Imports System.Reflection
Partial Public Module JK_Module_XML2OPT_PZ



    ''' <summary>
    ''' Returns True after a successful parse. With Czy_Test set, it instead returns whether at
    ''' least one invoice line was read, and error dialogs are not shown.
    ''' </summary>
    Public Function Kamsoft_XML(ByVal dok As String, Optional Czy_Test As Boolean = False) As Boolean

		Dim Jest_Pozycja As Boolean = False
		' The lookup tables are rebuilt on each call, so goods and contractor IDs from a
		' previously imported file cannot resolve lines or sellers in this one.
		local_Towary = New Towary_Class
		JK_Kontrahenci = New _Kontrahenci
		' Each invoice starts from the document as the caller seeded it (symbol, kind, type).
		Dim Dokument_Wzor As _Dokument = JK_Dokument

		Try
			Dim xmlDoc As New Xml.XmlDocument
			' A LoadXml failure is handled by the outer Catch and reported as a structure error;
			' failures after this point go to the inner Catch as decoding errors.
			xmlDoc.LoadXml(dok)

			Try
				' Only the element named dokumenty (any letter case) under the root is processed.
				' Its children are scanned three times, so goods and contractors are loaded before
				' any invoice looks them up, whatever their order in the file.
				For Each element1 In xmlDoc
					If TypeOf element1 Is Xml.XmlElement Then
						For Each element2 In element1
							If TypeOf element2 Is Xml.XmlElement Then
								If element2.Name.ToUpper = "dokumenty".ToUpper Then
									'przypisanie Towary 
									For Each element3 As Xml.XmlElement In element2
										If element3.Name.ToUpper = "towary".ToUpper Then
											For Each element4 As Xml.XmlElement In element3
												Dim towar As New Towary_Class.Towar_Class
												For Each element5 As Xml.XmlElement In element4
													Select Case element5.Name.ToUpper
														Case "id-towaru".Trim.ToUpper
															towar.TowarID = element5.InnerText.Trim
														Case "id-towaru-ks".Trim.ToUpper
															towar.KodTowaru = element5.InnerText.Trim
															' The unit is set to szt only when id-towaru-ks is
															' present; invoice lines later trim this value and
															' pass it through the unit mapping.
															towar.JM = "szt"
														Case "kod-cn".Trim.ToUpper
															Continue For
														Case "stawka-vat".Trim.ToUpper
															' The dot is swapped for a comma before CDbl, which
															' parses with the current culture: under a
															' comma-decimal culture, "23.00" becomes "23,00" and
															' yields 23.
															towar.StawkaVAT = CDbl(element5.InnerText.Trim.Replace(".", ","))
															towar.StawkaVAT_FLAGA = Sprawdz_Flage_VAT(towar.StawkaVAT)
														Case "nazwa".Trim.ToUpper
															towar.Nazwa = element5.InnerText.Trim
														Case "pkwiu".Trim.ToUpper
															towar.PKWIU = element5.InnerText.Trim

													End Select

												Next
												local_Towary.DodajTowar(towar)
											Next
										End If
									Next

									'przypisanie Kontrahenci 
									For Each element3 As Xml.XmlElement In element2
										If element3.Name.ToUpper = "kontrahenci".ToUpper Then
											For Each element4 As Xml.XmlElement In element3
												Dim kontrahent As New _Kontrahent
												For Each element5 As Xml.XmlElement In element4
													Select Case element5.Name.ToUpper
														Case "id-knt".Trim.ToUpper
															kontrahent.KntID = element5.InnerText.Trim
														Case "nip".Trim.ToUpper
															kontrahent.Nip = element5.InnerText.Trim
															' The NIP doubles as the contractor's acronym, which
															' the invoice header later copies to the seller.
															kontrahent.Akronim = element5.InnerText.Trim
														Case "nazwa".Trim.ToUpper
															kontrahent.Nazwa = element5.InnerText.Trim
														Case "miejscowosc".Trim.ToUpper
															kontrahent.Miasto = element5.InnerText.Trim
														Case "kod-pocztowy".Trim.ToUpper
															kontrahent.KodPocztowy = element5.InnerText.Trim
														Case "ulica".Trim.ToUpper
															kontrahent.Adres = element5.InnerText.Trim
													End Select

												Next
												JK_Kontrahenci.DodajKontrahenta(kontrahent)
											Next
										End If
									Next

									'przypisanie faktury 
									For Each element3 As Xml.XmlElement In element2
										If element3.Name.ToUpper = "faktury".ToUpper Then
											For Each element4 As Xml.XmlElement In element3
												If element4.Name.ToUpper = "faktura".ToUpper Then
													' Each faktura restarts JK_Dokument from the seed
													' captured at entry before its header and lines are
													' filled.
													JK_Dokument = Dokument_Wzor
													For Each element5 As Xml.XmlElement In element4
														If element5.Name.ToUpper = "naglowek".ToUpper Then
															For Each element6 As Xml.XmlElement In element5
																Select Case element6.Name.ToUpper
																	Case "id-knt-sprzedawcy".ToUpper
																		Dim kontrahent As _Kontrahent
																		' The seller ID must parse as an integer and match a
																		' contractor loaded from kontrahenci. That
																		' contractor's name, address, city, postcode, NIP
																		' and ID are copied into the document's Podmiot.
																		kontrahent = JK_Kontrahenci.OddajKontrahenta_ID(CInt(element6.InnerText.Trim))
																		JK_Dokument.Naglowek.Podmiot.Akronim = kontrahent.Akronim
																		JK_Dokument.Naglowek.Podmiot.Adres = kontrahent.Adres
																		JK_Dokument.Naglowek.Podmiot.KodPocztowy = kontrahent.KodPocztowy
																		JK_Dokument.Naglowek.Podmiot.Miasto = kontrahent.Miasto
																		JK_Dokument.Naglowek.Podmiot.Nazwa = kontrahent.Nazwa
																		JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(kontrahent.Nip)
																		JK_Dokument.Naglowek.Podmiot.KntID = kontrahent.KntID


																	Case "DATA-WYSTAWIENIA".ToUpper
																		' CDate parses the text with the current culture
																		' settings.
																		JK_Dokument.Naglowek.DataWystawienia = CDate(element6.InnerText.Trim)
																	Case "DATA-SPRZEDAZY".ToUpper
																		JK_Dokument.Naglowek.DataSprzedazy = CDate(element6.InnerText.Trim)
																	Case "NR-faktury".ToUpper
																		JK_Dokument.Naglowek.NumerObcy = element6.InnerText.Trim
																	Case "forma-platnosci".ToUpper
																		JK_Dokument.Naglowek.FormaPlat = element6.InnerText.Trim
																	Case "wartosc-netto".ToUpper
																		JK_Dokument.Naglowek.RazemNetto = CDbl(element6.InnerText.Trim.Replace(".", ","))
																	Case "wartosc-vat".ToUpper
																		JK_Dokument.Naglowek.RazemVAT = CDbl(element6.InnerText.Trim.Replace(".", ","))
																	Case "wartosc-brutto".ToUpper
																		JK_Dokument.Naglowek.RazemBrutto = CDbl(element6.InnerText.Trim.Replace(".", ","))

																End Select
															Next
														End If
														If element5.Name.ToUpper = "POZYCJE".ToUpper Then
															For Each element6 As Xml.XmlElement In element5
																If element6.Name.ToUpper = "POZYCJA".ToUpper Then
																	Dim pozycja As New InvoiceLine
																	For Each element7 As Xml.XmlElement In element6

																		Select Case element7.Name.ToUpper
																			Case "ILOSC".ToUpper

																				pozycja.Ilosc = CDbl(element7.InnerText.Trim.Replace(".", ","))
																			Case "id-towaru".ToUpper
																				' Name, code, unit and VAT rate come from the goods
																				' entry with this integer ID, so line data depend
																				' entirely on the towary section. The VAT flag is
																				' then derived from the rate copied here.
																				Dim towarX As Towary_Class.Towar_Class = local_Towary.OddajTowar_ID(CInt(element7.InnerText.Trim))
																				pozycja.JM = Oddaj_Mapowanie_JM(towarX.JM.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
																				pozycja.KodTowaru = towarX.KodTowaru.Trim
																				pozycja.Nazwa = towarX.Nazwa.Trim
																				pozycja.StawkaVAT = CStr(towarX.StawkaVAT)

																				pozycja.FlagaVAT = Sprawdz_Flage_VAT(pozycja.StawkaVAT)
																			Case "kod-kreskowy".ToUpper
																				pozycja.EAN = element7.InnerText.Trim
																			Case "cena-netto".ToUpper
																				pozycja.Cena = CDbl(element7.InnerText.Trim.Replace(".", ","))

																		End Select
																	Next
																	' Jest_Pozycja becomes True once any invoice in the
																	' file has a line; it is not tracked per invoice.
																	JK_Dokument.DodajPozycje(pozycja)
																	Jest_Pozycja = True
																End If
															Next
														End If
													Next
													' Each invoice is appended when its faktura closes.
													' Invoices added before a later failure remain in
													' JK_Dokumenty even though the function then returns
													' False.
													JK_Dokumenty.Add(JK_Dokument)
												End If
											Next
										End If
									Next
								End If
							End If
						Next
					End If
				Next
				' The count shown is that of JK_Dokument after the loop, which is the last parsed
				' invoice, not the total for the file.
				My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf &
"liczba pozycji: " & CStr(JK_Dokument.Pozycje.Length)
				My.Forms.Form1.Button_Zapisz.Refresh()
				My.Forms.Form1.Button_Zapisz.Enabled = True
				My.Forms.Form1.Button_Porownaj_z_ZD.Enabled = True
				My.Forms.Form1.Button_ZapiszDokumeny.Enabled = True
				' IIf returns Object, which is converted back to Boolean on return.
				Return IIf(Czy_Test, Jest_Pozycja, True)
			Catch ex As Exception
				JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
				If Czy_Test = False Then
					JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Tlo_1, JK_Funkcje_Graficzne._Ikona.Ikona_20, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
					My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
				End If
				' The next call takes JK_Dokument as its seed, so after this reset a new import
				' would start from Nothing unless the caller seeds it again.
				JK_Dokument = Nothing
				Return False
			End Try
        Catch ex As Exception
			JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
			If Czy_Test = False Then
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Tlo_1, JK_Funkcje_Graficzne._Ikona.Ikona_20, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try

	End Function

    ''' <summary>
    ''' Reads one invoice from a fixed-column text export. The header row comes before the -KSBLOZ
    ''' marker, and item rows lie between that marker and the first ".----" after it. The return
    ''' value follows the same test-mode rule as the XML import.
    ''' </summary>
    Public Function Kamsoft_KT0(ByVal dok As String, Optional Czy_Test As Boolean = False) As Boolean
		Dim Jest_Pozycja As Boolean = False

		Try
		Dim nowy As String = dok
		' Mid's third argument is a length. Text is taken from the first line break for as many
		' characters as precede the -KSBLOZ marker, then cut back to the last line break and
		' trimmed. A missing line break or marker produces an invalid Mid argument, and the
		' exception is caught below.
		nowy = Mid(nowy, InStr(nowy, vbCrLf), InStr(nowy, "-KSBLOZ") - 1).Trim
		nowy = Mid(nowy, 1, InStrRev(nowy, vbCrLf)).Trim

		Dim txt As String = Mid(dok, InStr(dok, "-KSBLOZ"))
		txt = Mid(txt, 1, InStr(txt, ".----") - 1)
		' Element 0 is the marker row itself.
		Dim txtTable() As String = txt.Split(vbCrLf)


			With JK_Dokument.Naglowek
				' Header fields sit at fixed 1-based columns. The widths of the name and the
				' number equal the lengths of the dash-padded literals.
				.Podmiot.Nazwa = Mid(nowy, 1, "IdentDostawcy--------------------------------------".Length).Trim
				.Podmiot.Adres = ""
				.Podmiot.KodPocztowy = ""
				.Podmiot.Miasto = ""
				.Podmiot.Ustaw_NIP("")

				.NumerObcy = Mid(nowy, 67, "SymbolDokumentu---------".Length).Trim
				' Each date is built as "20" + two-digit year + month + day from columns 91–92,
				' 94–95 and 97–98; columns 93 and 96 are skipped separators. The resulting string
				' is then converted to a date; the same layout is used at columns 107 and 123.
				.DataWystawienia = "20" & Mid(nowy, 91, 2).Trim & "-" & Mid(nowy, 94, 2) & "-" & Mid(nowy, 97, 2)
				.DataSprzedazy = "20" & Mid(nowy, 107, 2).Trim & "-" & Mid(nowy, 110, 2) & "-" & Mid(nowy, 113, 2)
				.Termin = "20" & Mid(nowy, 123, 2).Trim & "-" & Mid(nowy, 126, 2) & "-" & Mid(nowy, 129, 2)
			End With

			Dim pozycja As New InvoiceLine
			' The loop starts at 1 to skip the marker row, and blank rows are ignored.
			For i As Integer = 1 To txtTable.Length - 1
				Dim linia As String = txtTable(i)
				If linia.Trim <> "" Then
					' The line is reset before each row so values from the previous row are not
					' reused.
					pozycja = Nothing
					' Fields sit at fixed columns: name 35 (81 chars), quantity 279 (11), net
					' price 307 (12), gross price 338 (16), VAT rate 361 (5), EAN 426 (15) and
					' code 441 (11). A row shorter than a start column gives an empty string, and
					' CDbl then fails on it.
					pozycja.KodTowaru = Mid(linia, 441, 11).Trim
					pozycja.Nazwa = Mid(linia, 35, 81).Trim
					' The unit is always mapped from the fixed value szt.
					pozycja.JM = Oddaj_Mapowanie_JM("szt", DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

					pozycja.Ilosc = CDbl(Mid(linia, 279, 11).Trim.Replace(".", ","))

					pozycja.Cena = CDbl(Mid(linia, 307, 12).Trim.Replace(".", ","))
					pozycja.StawkaVAT = CDbl(Mid(linia, 361, 5).Trim.Replace(".", ","))
					pozycja.FlagaVAT = Sprawdz_Flage_VAT(pozycja.StawkaVAT)
					pozycja.EAN = Mid(linia, 426, 15).Trim

					' Totals accumulate onto whatever totals JK_Dokument already holds, and VAT is
					' gross minus net for each row. Example: quantity 2, net 10 and gross 12.3 add
					' 20 to net and 24.6 − 20 = 4.6 to VAT; brutto is then recomputed as running
					' net plus VAT.
					JK_Dokument.Naglowek.RazemNetto += pozycja.Cena * pozycja.Ilosc
					JK_Dokument.Naglowek.RazemVAT += (CDbl(Mid(linia, 338, 16).Trim.Replace(".", ",")) * pozycja.Ilosc) - (pozycja.Cena * pozycja.Ilosc)
					JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemNetto + JK_Dokument.Naglowek.RazemVAT

					JK_Dokument.DodajPozycje(pozycja)
					Jest_Pozycja = True
					oo()
				End If

			Next

			' The whole file becomes one document, appended once after all rows are read.
			JK_Dokumenty.Add(JK_Dokument)
			My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf &
"liczba pozycji: " & CStr(JK_Dokument.Pozycje.Length)
			My.Forms.Form1.Button_Zapisz.Refresh()
			My.Forms.Form1.Button_Zapisz.Enabled = True
			My.Forms.Form1.Button_Porownaj_z_ZD.Enabled = True
			My.Forms.Form1.Button_ZapiszDokumeny.Enabled = True
			Return IIf(Czy_Test, Jest_Pozycja, True)
        Catch ex As Exception
			JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
			If Czy_Test = False Then
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Tlo_1, JK_Funkcje_Graficzne._Ikona.Ikona_20, "Błąd struktury pliku", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            ' An exception raised before the append leaves JK_Dokumenty unchanged, and the partly
            ' filled document is dropped with JK_Dokument.
            JK_Dokument = Nothing
            Return False
        End Try

    End Function


End Module
