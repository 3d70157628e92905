Public Module JK_NIP

    ''' <summary>
    ''' The country prefix of a NIP: its first two characters when both are letters (as written), e.g. "DE" for
    ''' "DE123456789", "AT" for "ATU12345678", "PL" for "PL5260250274"; "" for a number without a prefix such as
    ''' "5260250274". The caller removes spaces and hyphens first.
    ''' </summary>
    Public Function JK_NIP_oddaj_Kraj(Nip As String) As String
        Dim n As String = If(Nip, "").Trim
        If n.Length > 2 AndAlso Char.IsLetter(n(0)) AndAlso Char.IsLetter(n(1)) Then Return n.Substring(0, 2)
        Return ""
    End Function

End Module
