' Parses an invoice XML string into the shared JK_Dokument. It reads header dates and number,
' seller identity and address, summary totals and one InvoiceLine per Line element, then appends
' the document to JK_Dokumenty and enables the import buttons on Form1. Two nested Try blocks
' separate malformed XML, caught by the outer block, from failures while reading values, caught by
' the inner one. Both paths hide the progress indicator, report the error unless in test mode, set
' JK_Dokument to Nothing and return False. JK_Dokument must exist before the call, because values
' are written straight into its members.
Imports System.Xml
Imports JK_Bibliotekax_4.JK_Fbird
Imports JK_Bibliotekax_4.JK_Printx
Imports JK_Bibliotekax_4.JK_Obiekty
Imports JK_Bibliotekax_4.JK_Funkcje
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.JK_Kontrolki
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.module_jk_progres
Imports JK_Bibliotekax_4
Partial Public Module JK_Module_XML2OPT_PZ

  ''' <summary>
  ''' In normal mode a successful parse returns True. In test mode it returns True only if at least
  ''' one Line was added, so a file with an empty Invoice-Lines section yields False.
  ''' </summary>
  Public Function TRYUMF(ByVal dok As String,
                 Optional Czy_Test As Boolean = False) As Boolean
    Dim Czy_Dodano As Boolean = False
    Try

      ' pobranie danych XML
      Dim Dokument_XML As New XmlDocument
      Dokument_XML.LoadXml(dok)

      Try
        With Dokument_XML
          ' Enumerating the document yields its top-level nodes, and only the single root element
          ' passes the XmlElement check; declarations and comments are skipped.
          For Each wpis_xml As Object In Dokument_XML
            If TypeOf wpis_xml Is XmlElement Then
              For Each wpis_el As XmlElement In wpis_xml.SelectNodes("*")
                ' Names are compared upper-cased, so tags match regardless of letter case, for
                ' example "invoice-header".
                Select Case wpis_el.Name.ToUpper
                  Case "Invoice-Header".ToUpper
                    For Each e As XmlElement In wpis_el.SelectNodes("*")
                      Select Case e.Name.ToUpper
                        Case "InvoiceDate".ToUpper
                          JK_Dokument.Naglowek.DataWystawienia = e.InnerText.Trim
                        Case "SalesDate".ToUpper
                          JK_Dokument.Naglowek.DataSprzedazy = e.InnerText.Trim
                        Case "InvoiceNumber".ToUpper
                          JK_Dokument.Naglowek.NumerObcy = e.InnerText.Trim
                        Case "InvoicePaymentDueDate".ToUpper
                          JK_Dokument.Naglowek.Termin = e.InnerText.Trim
                      End Select
                    Next
                  Case "Invoice-Parties".ToUpper
                    For Each e As XmlElement In wpis_el.SelectNodes("*")
                      If e.Name.ToUpper = "Seller".ToUpper Then
                        For Each e1 As XmlElement In e.SelectNodes("*")
                          Select Case e1.Name.ToUpper
                            Case "Name".ToUpper
                              JK_Dokument.Naglowek.Podmiot.Nazwa = e1.InnerText.Trim
                            Case "TaxID".ToUpper
                              ' Spaces and hyphens are stripped before the tax ID is set, so
                              ' "123-456 78 90" becomes "1234567890".
                              JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(e1.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                            Case "StreetAndNumber".ToUpper
                              JK_Dokument.Naglowek.Podmiot.Adres = e1.InnerText.Trim
                            Case "PostalCode".ToUpper
                              JK_Dokument.Naglowek.Podmiot.KodPocztowy = e1.InnerText.Trim
                            Case "CityName".ToUpper
                              JK_Dokument.Naglowek.Podmiot.Miasto = e1.InnerText.Trim
                          End Select
                        Next
                      End If
                    Next
                  Case "Invoice-Summary".ToUpper
                    For Each e As XmlElement In wpis_el.SelectNodes("*")
                      Select Case e.Name.ToUpper
                        Case "TotalNetAmount".ToUpper
                          ' The decimal point is swapped for a comma, so "1234.50" is stored as
                          ' "1234,50". The two other totals below follow the same rule.
                          JK_Dokument.Naglowek.RazemNetto = e.InnerText.Trim.Replace(".", ",")
                        Case "TotalTaxAmount".ToUpper
                          JK_Dokument.Naglowek.RazemVAT = e.InnerText.Trim.Replace(".", ",")
                        Case "TotalGrossAmount".ToUpper
                          JK_Dokument.Naglowek.RazemBrutto = e.InnerText.Trim.Replace(".", ",")
                      End Select
                    Next
                  Case "Invoice-Lines".ToUpper
                    For Each e As XmlElement In wpis_el.SelectNodes("*")
                      If e.Name.ToUpper = "Line".ToUpper Then
                        ' A fresh line object is built for each Line element, and any field whose
                        ' child tag is absent is simply left unset.
                        Dim P As New InvoiceLine
                        For Each e1 As XmlElement In e.SelectNodes("*")
                          If e1.Name.ToUpper = "Line-Item".ToUpper Then
                            For Each e2 As XmlElement In e1.SelectNodes("*")
                              Select Case e2.Name.ToUpper
                                Case "EAN".ToUpper
                                  P.EAN = e2.InnerText.Trim
                                Case "SupplierItemCode".ToUpper
                                  P.KodTowaru = e2.InnerText.Trim
                                Case "InvoiceQuantity".ToUpper
                                  P.Ilosc = e2.InnerText.Trim.Replace(".", ",")
                                Case "UnitOfMeasure".ToUpper
                                  ' The unit code is passed through the shared mapping helper
                                  ' rather than stored exactly as read.
                                  P.JM = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(e2.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False) ' UnitOfMeasure>PCE<
                                Case "ItemDescription".ToUpper
                                  P.Nazwa = e2.InnerText.Trim
                                Case "TaxRate".ToUpper
                                  ' The rate is normalised before use. For example, "23.00%"
                                  ' becomes "23,00", and under a culture with a comma decimal
                                  ' separator CDbl turns it into "23". A non-numeric rate throws,
                                  ' and the inner Catch then aborts the whole import. FlagaVAT is
                                  ' derived from the normalised rate, so it must be set after it.
                                  P.StawkaVAT = CStr(CDbl(e2.InnerText.Trim.Replace(".", ",").Replace("%", "")))
                                  P.FlagaVAT = Sprawdz_Flage_VAT(P.StawkaVAT)
                                Case "NetAmount".ToUpper
                                  P.Cena = e2.InnerText.Trim.Replace(".", ",")
                              End Select
                            Next
                          End If
                        Next
                        ' The line is added only after all its Line-Item children have been read,
                        ' and Czy_Dodano records that at least one line exists.
                        JK_Dokument.DodajPozycje(P)
                        Czy_Dodano = True
                      End If
                    Next
                End Select
              Next

              ' This runs inside the root-element branch, so the document is appended once per
              ' parsed file.
              JK_Dokumenty.Add(JK_Dokument)
            End If
          Next
        End With


        ' The caption combines the document symbol read from the registry with the number of lines
        ' collected.
        Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
        Form1.Button_Zapisz.Refresh()
        Form1.Button_Zapisz.Enabled = True
        Form1.Button_Porownaj_z_ZD.Enabled = True
        Form1.Button_ZapiszDokumeny.Enabled = True
        ' IIf returns an Object, which is converted to the Boolean result here.
        Return IIf(Czy_Test = True, Czy_Dodano, True)
      Catch ex As Exception
        JK_Progres_Ukryj(JK_Progres)
        If Czy_Test <> True Then
          ' Test mode suppresses the message and the caption reset, so callers can probe a file
          ' without any visible effect.
          JK_Komunikat(_Tlo.Czerwone, _Ikona.Error_, "Błąd dekodowania danych pliku XML", ex.Message, "", , "", , True, -1, DialogResult.OK, -1, "", , Nothing)
          Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
        End If
        ' The current document is cleared so that a partly filled one is not used afterwards.
        JK_Dokument = Nothing
        Return False
      End Try
    Catch ex As Exception
      ' This block is reached when LoadXml rejects the string as structurally invalid, because the
      ' inner block catches every later failure.
      JK_Progres_Ukryj(JK_Progres)
      If Czy_Test <> True Then
        JK_Komunikat(_Tlo.Czerwone, _Ikona.Error_, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", , "", , True, -1, DialogResult.OK, -1, "", , Nothing)
        Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
      End If
      JK_Dokument = Nothing
      Return False
    End Try
  End Function

End Module
