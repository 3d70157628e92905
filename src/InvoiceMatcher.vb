''' <summary>
''' Links a JPK_FA FakturaWiersz row to its Faktura header by the invoice number: NumerObcy2 holds
''' the row's P_2B, and a header matches when its NumerObcy equals it. A new matcher starts from
''' the previous row's number.
''' </summary>
Public Class InvoiceMatcher
    Public NumerObcy2 As String = ""

    Public Sub New(poprzedni As InvoiceMatcher)
        If poprzedni IsNot Nothing Then NumerObcy2 = poprzedni.NumerObcy2
    End Sub

    Public Function MatchesNumerObcy(dokument As JK_Module_XML2OPT_PZ._Dokument) As Boolean
        Return dokument.Naglowek.NumerObcy = NumerObcy2
    End Function
End Class
