' Converts two supplier invoice formats into the shared JK_Dokument: RAYAN reads an XML report
' export and SEWERA reads semicolon-separated text lines. RAYAN loads the XML and hands each
' FormattedAreaPair child of the root to RAYAN_pom. RAYAN_pom recurses through elements and maps
' ObjectName/FormattedValue pairs either to header fields or to the line item held in the module
' field pom_pozycja_RAYAN, which carries the unfinished item between recursive calls. Both readers
' expect JK_Dokument to exist before the call. On success they update the save button, enable
' three buttons and append JK_Dokument to JK_Dokumenty; on failure they set it to Nothing.
Partial Public Module JK_Module_XML2OPT_PZ

#Region "Zmienne"
#End Region

#Region "Typy funkcji"

#Region "RAYAN"

    ''' <summary>
    ''' Walks pom0's child nodes depth-first. FieldName is passed ByVal, so a FieldName attribute
    ''' read here applies to this object's subtree and to later siblings in the same loop, but never
    ''' to the caller's level. RAYAN starts it as "", so objects before any FieldName are only
    ''' searched, not read.
    ''' </summary>
    Private Sub RAYAN_pom(pom0 As Xml.XmlElement, FieldName As String)

        For Each pom In pom0
            'pom1 niewiadomo w sumie co zawiera, ale niech bedzie  wraz z jego dziecmi
            If TypeOf (pom) Is Xml.XmlElement Then
                'pom1 jest elementem, biore go
                Dim pom1 As Xml.XmlElement = pom
                JK_Bibliotekax_4.Module_JK_Funkcje.oo()

                'FormattedReportObject to nagłowek i pozycje
                If pom1.Name.ToUpper = "FormattedReportObject".ToUpper Then

                    'nazwa w FormattedAreaPair 
                    If pom1.HasAttributes Then
                        For Each attr As Xml.XmlAttribute In pom1.Attributes
                            If attr.Name.ToUpper = "FieldName".ToUpper Then
                                FieldName = attr.Value
                            End If
                        Next
                    End If

                    ' An object without a FieldName is not read as a value. Only its children are
                    ' searched, by the call below.
                    If Not FieldName.Trim = "" Then

                        ' Only direct element children are read. If ObjectName repeats, the last
                        ' one wins; if it is missing, it stays "" and falls to Case Else.
                        Dim ObjectName As String = ""
                        Dim FormattedValue As String = ""
                        For Each pomA In pom1.ChildNodes
                            If TypeOf (pomA) Is Xml.XmlElement Then
                                Dim pomB As Xml.XmlElement = pomA
                                If pomB.Name.ToUpper = "ObjectName".ToUpper Then ObjectName = pomB.InnerText
                                If pomB.Name.ToUpper = "FormattedValue".ToUpper Then FormattedValue = pomB.InnerText
                            End If
                        Next

                        'obsługa naglowka
                        JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                        Select Case ObjectName.ToUpper
                            Case "z1VObrotNettof1".ToUpper
                                ' Header amounts stay text with dots turned into commas, e.g.
                                ' "1234.50" becomes "1234,50".
                                JK_Dokument.Naglowek.RazemNetto = FormattedValue.Trim.Replace(".", ",")
                            Case "z1VKwotaVATf1".ToUpper
                                JK_Dokument.Naglowek.RazemVAT = FormattedValue.Trim.Replace(".", ",")
                            Case "z1VObrotBruttof1".ToUpper
                                JK_Dokument.Naglowek.RazemBrutto = FormattedValue.Trim.Replace(".", ",")
                            Case "FldDataWyst".ToUpper
                                JK_Dokument.Naglowek.DataWystawienia = FormattedValue.Trim
                            Case "FldDataSprz".ToUpper
                                JK_Dokument.Naglowek.DataSprzedazy = FormattedValue.Trim
                            Case "Tytul".ToUpper
                                JK_Dokument.Naglowek.NumerObcy = FormattedValue.Trim
                            Case "FldTermin".ToUpper
                                ' Keeps the text after the first "=" and before the last "(", e.g.
                                ' "Termin = 14 dni (przelew)" gives "14 dni (przelew)" and then
                                ' "14 dni". Without "=", InStr returns 0 and the whole text is
                                ' kept. Without "(", Mid receives length -1 and throws, which
                                ' RAYAN's inner Catch turns into a failed import.
                                Dim Termin_pom As String = Mid(FormattedValue, InStr(FormattedValue, "=") + 1).Trim
                                Termin_pom = Mid(Termin_pom, 1, InStrRev(Termin_pom, "(") - 1).Trim
                                JK_Dokument.Naglowek.Termin = Termin_pom
                            Case "InvoiceCurrency".ToUpper
                                JK_Dokument.Naglowek.Waluta = FormattedValue.Trim
                            Case "FldNazwaPelnaPodmiotu".ToUpper
                                JK_Dokument.Naglowek.Podmiot.Nazwa = FormattedValue.Trim
                            Case "FldAdresPodmiotu".ToUpper
                                JK_Dokument.Naglowek.Podmiot.Adres = FormattedValue.Trim
                            Case "PostalCode".ToUpper
                                JK_Dokument.Naglowek.Podmiot.KodPocztowy = FormattedValue.Trim
                            Case "FldMiejsceWyst".ToUpper
                                JK_Dokument.Naglowek.Podmiot.Miasto = FormattedValue.Trim
                            Case "FldNipPodmiotu".ToUpper
                                ' Spaces are removed before "NIP:", so "NIP: 123-456-78-90"
                                ' becomes "NIP:1234567890" and then "1234567890". Reversing the
                                ' order would leave the prefix in place.
                                JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(FormattedValue.Trim.Replace(" ", "").Replace("-", "").Replace("NIP:", "").Trim)

                            ' Each item number starts a new item. The item gathered so far is
                            ' committed before the field is replaced, so item fields must follow
                            ' their own "z1Lpf1".
                            Case "z1Lpf1".ToUpper  'oznacza kolejna pozycje 

                                'dopisuje zgromadzony pozycje do dokumentu jeżeli istaniej
                                If Not IsNothing(pom_pozycja_RAYAN) Then
                                    JK_Dokument.DodajPozycje(pom_pozycja_RAYAN)
                                End If

                                'usuwam poprzednią pozycje
                                pom_pozycja_RAYAN = New InvoiceLine
                            Case "z1NazwaLubOpisf1".ToUpper
                                ' Before the first "z1Lpf1", pom_pozycja_RAYAN is Nothing (RAYAN
                                ' resets it), and setting a field throws.
                                pom_pozycja_RAYAN.Nazwa = FormattedValue.Trim
                                ' Code and catalogue number are the text up to the first space,
                                ' e.g. "ABC12 Śruba M8" gives "ABC12". With no space, InStr
                                ' returns 0, Mid takes zero characters, and both fields are "".
                                pom_pozycja_RAYAN.KodTowaru = Mid(FormattedValue, 1, InStr(FormattedValue, " ")).Trim
                                pom_pozycja_RAYAN.NrKatalogowy = Mid(FormattedValue, 1, InStr(FormattedValue, " ")).Trim
                            Case "z1Iloscf1".ToUpper
                                ' CDbl parses with the current culture, so the dot is replaced to
                                ' suit a comma decimal separator, e.g. "2.5" becomes 2,5.
                                pom_pozycja_RAYAN.Ilosc = CDbl(FormattedValue.Trim.Replace(".", ","))
                            Case "z1Jmf1".ToUpper
                                pom_pozycja_RAYAN.JM = FormattedValue.Trim
                            Case "z1CenaNettoZRabf1".ToUpper : pom_pozycja_RAYAN.Cena = CDbl(FormattedValue.Trim.Replace(".", ","))
                            Case "z1StawkaVATf1".ToUpper : pom_pozycja_RAYAN.StawkaVAT = CDbl(FormattedValue.Trim.Replace(".", ",")) : pom_pozycja_RAYAN.FlagaVAT = Sprawdz_Flage_VAT(pom_pozycja_RAYAN.StawkaVAT)
                            Case Else
                                JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                        End Select

                        JK_Bibliotekax_4.Module_JK_Funkcje.oo()

                    End If

                End If

                ' Recursion runs for every element with children, not only FormattedReportObject,
                ' and passes the FieldName as updated above.
                If pom.HasChildNodes Then RAYAN_pom(pom, FieldName)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns True on success. With Czy_Test it returns whether an item was committed, which
    ''' Pom_Wynik records.
    ''' </summary>
    Public Function RAYAN(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim Pom_Wynik As Boolean = False
        Try
            Dim xmlDoc As New Xml.XmlDocument
            ' Without a resolver, LoadXml does not fetch external resources such as DTDs
            ' referenced by the input.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(dok)

            Try
                ' Clears any item left by an earlier call so it is not committed into this
                ' document.
                pom_pozycja_RAYAN = Nothing
                ' Enumerating the document yields its top-level nodes. Only the root element is
                ' used, and only its direct FormattedAreaPair children start the walk.
                For Each pom In xmlDoc
                    If TypeOf (pom) Is Xml.XmlElement Then
                        For Each pom1 As Xml.XmlElement In pom
                            If pom1.Name.ToUpper = "FormattedAreaPair".ToUpper Then
                                RAYAN_pom(pom1, "")
                            End If
                        Next
                    End If
                Next
                ' The last item has no later "z1Lpf1" to commit it, so it is added here.
                If Not IsNothing(pom_pozycja_RAYAN) Then JK_Dokument.DodajPozycje(pom_pozycja_RAYAN) : pom_pozycja_RAYAN = Nothing : Pom_Wynik = True

                ' The caption shows the document symbol from the registry and the number of items
                ' now in JK_Dokument.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine _
                        & "liczba pozycji: " & JK_Dokument.Pozycje.Length

                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                JK_Dokumenty.Add(JK_Dokument)
                ' IIf returns Object, which is converted to the Boolean result.
                Return IIf(Czy_Test, Pom_Wynik, True)

            Catch ex As Exception
                ' Errors raised during the walk land here, such as an unparsable number or an item
                ' field before the first "z1Lpf1". XML that fails to load goes to the outer Catch,
                ' which shows a different message.
                JK_Bibliotekax_4.Module_JK_Progres.JK_Progres_Ukryj(JK_Progres)
                If Not Czy_Test Then
                    JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' Both readers dereference JK_Dokument, so a new document must be assigned before
                ' the next import.
                JK_Dokument = Nothing
                Return False

            End Try

        Catch ex As Exception
            JK_Bibliotekax_4.Module_JK_Progres.JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False

        End Try

    End Function

#End Region

#Region "SEWERA"
    ''' <summary>
    ''' The first line is the header: field 0 is the NIP, 1 the number, 3 the date used for both
    ''' issue and sale, and 4 the payment term. The split lines sit outside Try, so a Nothing dok
    ''' throws to the caller uncaught.
    ''' </summary>
    Public Function SEWERA(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim Pom As Boolean = False
        Dim pliki() As String = dok.Split(vbLf)
        Dim ln() As String = pliki(0).Split(";")

        Try

            'dane zawarte w 1 linii
            JK_Dokument.Naglowek.Podmiot.Nazwa = "SEWERA"
            JK_Dokument.Naglowek.Podmiot.Adres = ""
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = ""
            JK_Dokument.Naglowek.Podmiot.Miasto = ""
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(ln(0).Trim.Replace(" ", "").Replace("-", ""))
            JK_Dokument.Naglowek.DataWystawienia = ln(3).Trim
            JK_Dokument.Naglowek.DataSprzedazy = ln(3).Trim
            JK_Dokument.Naglowek.NumerObcy = ln(1).Trim
            JK_Dokument.Naglowek.Termin = ln(4).Trim

            'dane wiersza i sumowanie wartości 
            Dim PZ As New InvoiceLine
            For i = 1 To pliki.Length - 2
                ln = pliki(i).Split(";")
                PZ = New InvoiceLine
                ' Item columns are read by position: 0 code, 1 EAN, 2 name, 3 quantity, 4 price, 8
                ' unit, 9 VAT rate. Quote characters are stripped from them.
                PZ.KodTowaru = ln(0).Replace("""", "")
                PZ.EAN = ln(1).Replace("""", "").Trim
                PZ.Nazwa = ln(2).Replace("""", "")
                ' Dots become commas for the same comma-decimal parsing used by CDbl below.
                PZ.Ilosc = ln(3).Replace(".", ",").Replace("""", "")
                PZ.Cena = ln(4).Trim.Replace("""", "").Replace(".", ",")
                PZ.StawkaVAT = CDbl(ln(9).Trim.Replace("""", "").Replace(".", ","))
                PZ.FlagaVAT = Sprawdz_Flage_VAT(PZ.StawkaVAT)
                ' The unit column is translated by the library mapping routine, with DefaultUnit
                ' and the mapping text passed in.
                PZ.JM = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(ln(8).Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                ' Header totals add to whatever JK_Dokument already holds, so they must start at
                ' zero. VAT uses the line's rate, e.g. 2 x 10,00 at 23 adds 20,00 net, 4,60 VAT
                ' and 24,60 gross.
                JK_Dokument.Naglowek.RazemNetto += PZ.Ilosc * PZ.Cena
                JK_Dokument.Naglowek.RazemVAT += PZ.Ilosc * PZ.Cena * (CDbl(PZ.StawkaVAT) / 100)
                JK_Dokument.Naglowek.RazemBrutto += (PZ.Ilosc * PZ.Cena + PZ.Ilosc * PZ.Cena * (CDbl(PZ.StawkaVAT) / 100))

                JK_Dokument.DodajPozycje(PZ)
                ' Set once any item line is added. In test mode this tells the caller whether the
                ' file held items.
                Pom = True
            Next
            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine _
                & "liczba pozycji: " & JK_Dokument.Pozycje.Length
            Form1.Button_Zapisz.Refresh()
            Form1.Button_Zapisz.Enabled = True
            Form1.Button_Porownaj_z_ZD.Enabled = True
            Form1.Button_ZapiszDokumeny.Enabled = True

            ' Successful reads of either format append the same JK_Dokument instance to
            ' JK_Dokumenty.
            JK_Dokumenty.Add(JK_Dokument)
            Return IIf(Czy_Test, Pom, True)

        Catch ex As Exception
            ' Catches too-short lines (for example, a missing column 9), unparsable numbers and a
            ' header with fewer than five fields. Items already added stay in JK_Dokument until it
            ' is cleared below.
            JK_Bibliotekax_4.Module_JK_Progres.JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury pliku", ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False

        End Try

    End Function

#End Region


#End Region

End Module
