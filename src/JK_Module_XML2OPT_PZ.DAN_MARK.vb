' Reads an XML invoice passed as text into the shared JK_Dokument, filling header totals, dates,
' number, currency, seller details and one position per Line-Item, then appends the document to
' JK_Dokumenty. Afterwards the Form1 import buttons are relabelled with the document symbol from
' the registry and the line count, and enabled. Two nested Try blocks keep a load failure apart
' from a failure while reading values. Both handlers hide the progress indicator, show a message
' unless in test mode, clear JK_Dokument and return False. JK_Dokument must already exist before
' the call, because every section writes straight into it.
Imports System.Windows.Forms
Imports ADODB
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.JK_Windows_Form_Functions
Imports JK_Bibliotekax_4.module_jk_progres
Imports JK_Bibliotekax_4.Module_JK_DiaNET_Struktury
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Rejestry

Imports JK_Bibliotekax_4.Module_JK_DataBase
Imports JK_Bibliotekax_4.Module_Funkcje_SL

Partial Public Module JK_Module_XML2OPT_PZ


#Region "Import MARK TORVOZA PELRATOR"

   ''' <summary>
   ''' In normal mode success returns True. With Czy_Test it returns whether at least one Line-Item
   ''' was added, and errors show no message.
   ''' </summary>
   Public Function DAN_MARK_Joanna_Danys(dok As String, Optional Czy_Test As Boolean = False) As Boolean
      Dim Czy_Sa_Pozycje As Boolean = False
      Try
         Dim XMLDoc1 As New Xml.XmlDocument
         ' LoadXml throws on malformed text, and only the outer handler catches that, so the
         ' message is the structure error rather than the decoding error.
         XMLDoc1.LoadXml(dok) 'Wczytanie XML 
         Try
            For Each xn0 As Object In XMLDoc1
               ' Only elements are walked, here and in every section (SelectNodes("*")), so the
               ' XML declaration and comments are skipped.
               If TypeOf (xn0) Is Xml.XmlElement Then
                  For Each x0 As Xml.XmlElement In xn0.SelectNodes("*")
                     ' Both sides are upper-cased, so tag names match regardless of case;
                     ' "invoice-summary" is read just like "Invoice-Summary".
                     If (x0.Name.ToUpper = "Invoice-Summary".ToUpper) Then
                        For Each x21 As Xml.XmlElement In x0.SelectNodes("*")
                           Select Case x21.Name.ToUpper
                              Case "TotalNetAmount".ToUpper
                                 ' Dots become commas, so "1234.50" is stored as "1234,50"; the
                                 ' same conversion is used for quantity, price and tax rate below.
                                 JK_Dokument.Naglowek.RazemNetto = x21.InnerText.Trim.Replace(".", ",")
                              Case "TotalTaxAmount".ToUpper
                                 JK_Dokument.Naglowek.RazemVAT = x21.InnerText.Trim.Replace(".", ",")
                              Case "TotalGrossAmount".ToUpper
                                 JK_Dokument.Naglowek.RazemBrutto = x21.InnerText.Trim.Replace(".", ",")
                           End Select
                        Next
                     End If
                     If (x0.Name.ToUpper = "Invoice-Header".ToUpper) Then
                        For Each x21 As Xml.XmlElement In x0.SelectNodes("*")
                           Select Case x21.Name.ToUpper
                              Case "InvoiceDate".ToUpper
                                 ' Dates are kept as the trimmed text from the file, with no
                                 ' parsing or format check here.
                                 JK_Dokument.Naglowek.DataWystawienia = x21.InnerText.Trim
                              Case "SalesDate".ToUpper
                                 JK_Dokument.Naglowek.DataSprzedazy = x21.InnerText.Trim
                              Case "InvoiceNumber".ToUpper
                                 JK_Dokument.Naglowek.NumerObcy = x21.InnerText.Trim

                              Case "InvoicePaymentDueDate".ToUpper
                                 JK_Dokument.Naglowek.Termin = x21.InnerText.Trim
                              Case "InvoiceCurrency".ToUpper
                                 JK_Dokument.Naglowek.Waluta = x21.InnerText.Trim
                           End Select
                        Next
                     End If
                     If (x0.Name.ToUpper = "Invoice-Parties".ToUpper) Then
                        For Each x11 As Xml.XmlElement In x0.SelectNodes("*")
                           If (x11.Name.ToUpper = "Seller".ToUpper) Then
                              For Each x21 As Xml.XmlElement In x11.SelectNodes("*")
                                 Select Case x21.Name.ToUpper
                                    Case "SellerName_1".ToUpper
                                       JK_Dokument.Naglowek.Podmiot.Nazwa = x21.InnerText.Trim
                                    Case "SellerAddressLine_1".ToUpper
                                       JK_Dokument.Naglowek.Podmiot.Adres = x21.InnerText.Trim
                                    Case "PostalCode".ToUpper
                                       JK_Dokument.Naglowek.Podmiot.KodPocztowy = x21.InnerText.Trim
                                    Case "City".ToUpper
                                       JK_Dokument.Naglowek.Podmiot.Miasto = x21.InnerText.Trim
                                    Case "TaxID".ToUpper
                                       ' Spaces and hyphens are removed before the tax ID is
                                       ' stored, so "123-456 78 90" is passed as "1234567890".
                                       JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(x21.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                    Case Else
                                       oo()
                                 End Select
                              Next
                           End If

                        Next
                     End If

                     If (x0.Name.ToUpper = "Invoice-Lines".ToUpper) Then
                        For Each x11 As Xml.XmlElement In x0.SelectNodes("*")
                           If (x11.Name.ToUpper = "Line".ToUpper) Then
                              For Each x21 As Xml.XmlElement In x11.SelectNodes("*")
                                 If (x21.Name.ToUpper = "Line-Item".ToUpper) Then
                                    ' A fresh InvoiceLine is created for each Line-Item, so fields
                                    ' whose tags are missing keep that object's defaults.
                                    Dim Poz As New InvoiceLine
                                    For Each x31 As Xml.XmlElement In x21.SelectNodes("*")
                                       Select Case x31.Name.ToUpper
                                          Case "BuyerPartNumber".ToUpper
                                             Poz.KodTowaru = x31.InnerText.Trim
                                          Case "ItemDescription".ToUpper
                                             Poz.Nazwa = x31.InnerText.Trim
                                          Case "InvoiceQuantity".ToUpper
                                             Poz.Ilosc = x31.InnerText.Trim.Replace(".", ",")
                                          Case "UnitOfMeasure".ToUpper
                                             ' The unit text, DefaultUnit and a mapping label and
                                             ' pattern are passed to Oddaj_Mapowanie_JM, which
                                             ' returns the unit stored on the position.
                                             Poz.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(x31.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                          Case "InvoiceUnitNetPrice".ToUpper
                                             Poz.Cena = x31.InnerText.Trim.Replace(".", ",")
                                          Case "TaxRate".ToUpper
                                             ' CDbl throws on a rate that is not numeric, and the
                                             ' inner handler then discards the whole document.
                                             ' Otherwise the numeric rate is what
                                             ' Sprawdz_Flage_VAT uses to set the VAT flag.
                                             Poz.StawkaVAT = CDbl(x31.InnerText.Trim.Replace(".", ","))
                                             Poz.FlagaVAT = Sprawdz_Flage_VAT(Poz.StawkaVAT)
                                          Case "EAN".ToUpper
                                             Poz.EAN = x31.InnerText.Trim
                                       End Select
                                    Next
                                    ' The position is added only after all its child tags are
                                    ' read, so their order inside Line-Item does not matter.
                                    JK_Dokument.DodajPozycje(Poz)
                                    Czy_Sa_Pozycje = True
                                 End If
                              Next
                           End If
                        Next
                     End If
                  Next
                  ' This runs once per top-level element of the document, which is the root, after
                  ' all its sections have been read.
                  JK_Dokumenty.Add(JK_Dokument)
               End If
            Next
            ' With symbol "PZ" and three positions the button reads "Rozpocznij import dokumentu
            ' PZ", a line break, then "liczba pozycji: 3".
            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length

            ' Refresh repaints the new two-line label at once instead of waiting for the next
            ' paint cycle.
            Form1.Button_Zapisz.Refresh()
            Form1.Button_Zapisz.Enabled = True
            Form1.Button_Porownaj_z_ZD.Enabled = True
            Form1.Button_ZapiszDokumeny.Enabled = True
            ' IIf returns an Object, which is converted back to Boolean on return.
            Return IIf(Czy_Test, Czy_Sa_Pozycje, True)
         Catch ex As Exception
            ' The progress indicator is hidden first, so it does not stay on screen behind the
            ' error message.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
               JK_Komunikat(_Tlo.Czerwone, _Ikona.X, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
               ' The label is reset to the symbol alone, without a line count, because no complete
               ' document was read.
               Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            ' Only the shared variable is cleared here. A document already appended to
            ' JK_Dokumenty before the failure stays in that list.
            JK_Dokument = Nothing
            Return False
         End Try
      Catch ex As Exception
         ' This handler catches only what the inner block does not, which is mainly the failure of
         ' LoadXml.
         JK_Progres_Ukryj(JK_Progres)
         If Czy_Test = False Then
            JK_Komunikat(_Tlo.Czerwone, _Ikona.X, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
         End If
         ' As in the inner handler, clearing JK_Dokument means it must be assigned again before
         ' the next call.
         JK_Dokument = Nothing
         Return False
      End Try
   End Function

#End Region

End Module
