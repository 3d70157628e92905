' Reads a Peppol UBL invoice, given as an XML string, into the shared JK_Dokument. Header fields
' come from the root's top-level elements, and one item is added per cac:InvoiceLine. The document
' is then appended to JK_Dokumenty and the import buttons on Form1 are enabled. Element names are
' compared case-insensitively but with their literal cbc: and cac: prefixes, so namespace URIs
' play no part. JK_Dokument must already exist before the call, and any failure sets it to Nothing
' and returns False.
Imports System.Data.SqlClient
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Talk
Imports JK_Bibliotekax_4.JK_Transact_Linq

Partial Public Module JK_Module_XML2OPT_PZ

	Public Function Peppol_eu(dok As String, Optional Czy_Test As Boolean = False) As Boolean
		' Stays False until at least one invoice line has been added, and only test mode returns
		' it.
		Dim Czy_Dane_Poprawne As Boolean = False
		Try
			Dim xml As New System.Xml.XmlDocument
			xml.LoadXml(dok)
			Try
				' Walks the document's top-level nodes, where only the root element passes the
				' type check. Each of the root's children must be an element, or the cast fails
				' and lands in the inner Catch.
				For Each element2 As Object In xml
					If TypeOf element2 Is System.Xml.XmlElement Then
						For Each element2_child As System.Xml.XmlElement In element2
							Select Case element2_child.Name.ToUpper
								Case "cbc:IssueDate".ToUpper
									' Both the issue date and the sale date are taken from
									' IssueDate.
									JK_Dokument.Naglowek.DataWystawienia = CDate(element2_child.InnerText.Trim)
									JK_Dokument.Naglowek.DataSprzedazy = CDate(element2_child.InnerText.Trim)

								Case "cbc:ID".ToUpper 'Numer faktury obcej
									JK_Dokument.Naglowek.NumerObcy = element2_child.InnerText.Trim
								Case "cbc:DueDate".ToUpper 'PeppolDue
									JK_Dokument.Naglowek.Termin = CDate(element2_child.InnerText.Trim)
								Case "cbc:DocumentCurrencyCode".ToUpper 'Waluta
									JK_Dokument.Naglowek.Waluta = element2_child.InnerText.Trim
								Case "cac:AccountingSupplierParty".ToUpper
									For Each element3 As System.Xml.XmlElement In element2_child
										If element3.Name.ToUpper = "cac:Party".ToUpper Then
											For Each element4 As System.Xml.XmlElement In element3
												Select Case element4.Name.ToUpper
													Case "cac:PartyLegalEntity".ToUpper
														For Each element5 As System.Xml.XmlElement In element4
															Select Case element5.Name.ToUpper
																Case "cbc:RegistrationName".ToUpper
																	JK_Dokument.Naglowek.Podmiot.Nazwa = element5.InnerText.Trim
															End Select
														Next
													Case "cac:PartyTaxScheme".ToUpper
														For Each element5 As System.Xml.XmlElement In element4
															Select Case element5.Name.ToUpper
																Case "cbc:CompanyID".ToUpper
																	' Spaces and dashes are stripped first, so "123-456
																	' 78" is passed on as "12345678".
																	JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(element5.InnerText.Trim.Replace(" ", "").Replace("-", ""))
															End Select
														Next
													Case "cac:PostalAddress".ToUpper
														For Each element5 As System.Xml.XmlElement In element4
															Select Case element5.Name.ToUpper
																Case "cbc:StreetName".ToUpper
																	JK_Dokument.Naglowek.Podmiot.Adres = element5.InnerText.Trim
																Case "cbc:BuildingNumber".ToUpper
																	' Appends to the street read before it, so "Main St"
																	' and "5" give "Main St 5". If BuildingNumber came
																	' first, a later StreetName would overwrite it.
																	JK_Dokument.Naglowek.Podmiot.Adres &= " " & element5.InnerText.Trim
																Case "cbc:CityName".ToUpper
																	JK_Dokument.Naglowek.Podmiot.Miasto = element5.InnerText.Trim
																Case "cbc:PostalZone".ToUpper
																	JK_Dokument.Naglowek.Podmiot.KodPocztowy = element5.InnerText.Trim
																Case "cac:Country".ToUpper
																	oo()
															End Select
														Next
												End Select
											Next
										End If
									Next
								Case "cac:TaxTotal".ToUpper
									For Each element3 As System.Xml.XmlElement In element2_child
										' Only a direct cbc:TaxAmount child counts, so amounts
										' nested in cac:TaxSubtotal are skipped, and a later
										' TaxTotal overwrites an earlier one.
										If element3.Name.ToUpper = "cbc:TaxAmount".ToUpper Then
											' The point is swapped for a comma before CDbl, which
											' parses with the current culture, so "19.50" becomes
											' "19,50" for a comma-decimal culture.
											JK_Dokument.Naglowek.RazemVAT = CDbl(element3.InnerText.Trim.Replace(".", ","))
										End If
									Next
								Case "cac:LegalMonetaryTotal".ToUpper
									For Each element3 As System.Xml.XmlElement In element2_child
										If element3.Name.ToUpper = "cbc:LineExtensionAmount".ToUpper Then
											JK_Dokument.Naglowek.RazemNetto = CDbl(element3.InnerText.Trim.Replace(".", ","))
										ElseIf element3.Name.ToUpper = "cbc:PayableAmount".ToUpper Then
											JK_Dokument.Naglowek.RazemBrutto = CDbl(element3.InnerText.Trim.Replace(".", ","))
										End If
									Next
								Case "cac:InvoiceLine".ToUpper
									Dim poz As New InvoiceLine
									For Each element3 As System.Xml.XmlElement In element2_child
										Select Case element3.Name.ToUpper
											Case "cbc:InvoicedQuantity".ToUpper
												poz.Ilosc = CDbl(element3.InnerText.Trim.Replace(".", ","))
											Case "cbc:LineExtensionAmount".ToUpper
												' This is the line's LineExtensionAmount, which in
												' this format is the line's net total, not a unit
												' price, so it is divided by the quantity read just
												' before it.
												poz.Cena = CDbl(element3.InnerText.Trim.Replace(".", ",")) / poz.Ilosc
											Case "cac:Item".ToUpper
												For Each element4 As System.Xml.XmlElement In element3
													Select Case element4.Name.ToUpper
														Case "cbc:Name".ToUpper
															poz.Nazwa = element4.InnerText.Trim
														Case "cac:ClassifiedTaxCategory".ToUpper
															For Each element5 As System.Xml.XmlElement In element4
																If element5.Name.ToUpper = "cbc:Percent".ToUpper Then
																	' Passing the rate through CDbl normalizes its text,
																	' so "23.00" is stored as "23" before the VAT flag
																	' is derived from it.
																	poz.StawkaVAT = CStr(CDbl(element5.InnerText.Trim.Replace(".", ",")))
																	poz.FlagaVAT = Sprawdz_Flage_VAT(poz.StawkaVAT)
																End If
															Next
														Case "cac:SellersItemIdentification".ToUpper
															For Each element5 As System.Xml.XmlElement In element4
																If element5.Name.ToUpper = "cbc:ID".ToUpper Then
																	poz.EAN = element5.InnerText.Trim
																End If
															Next
													End Select
												Next
										End Select
									Next
									' The line is added whatever fields it held, and one parsed
									' line is enough to mark the data as valid.
									JK_Dokument.DodajPozycje(poz)
									Czy_Dane_Poprawne = True
								Case Else
									oo()
							End Select
						Next
						' Added once per root element, after all of its children have been
						' processed.
						JK_Dokumenty.Add(JK_Dokument)
					End If
				Next

				' The caption combines the "Symbol dokumentu" register value with the number of
				' items now in the document.
				Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " _
					& JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf &
					"liczba pozycji: " & CStr(JK_Dokument.Pozycje.Length)

				Form1.Button_Zapisz.Refresh()
				Form1.Button_Zapisz.Enabled = True
				Form1.Button_Porownaj_z_ZD.Enabled = True
				Form1.Button_ZapiszDokumeny.Enabled = True

				' IIf yields an Object that is converted to Boolean. Outside test mode the result
				' is True even when no invoice line was found.
				Return IIf(Czy_Test, Czy_Dane_Poprawne, True)
			Catch ex As Exception
				JK_Progres_Ukryj(JK_Progres)
				If Not Czy_Test Then
					JK_Komunikat(_Tlo.Bialy,
								 _Ikona.Blad, "Błąd dekodowania danych pliku XML",
								 ex.Message, "", _Button_Ikona.Ok, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
					Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
				End If
				JK_Dokument = Nothing
				Return False
			End Try
		Catch ex As Exception
			JK_Progres_Ukryj(JK_Progres)
			If Not Czy_Test Then
				JK_Komunikat(_Tlo.Bialy,
							 _Ikona.Blad, "Błąd struktury XML",
							 "Błąd struktury XML " & ex.Message, "", _Button_Ikona.Ok, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
				Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
			End If
			JK_Dokument = Nothing
			Return False
		End Try
	End Function

End Module
