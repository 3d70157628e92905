Public Module JK_CRC32_Module

    ''' <summary>The encoding a text is turned into bytes with.</summary>
    Public Enum _Encoding_Enum
        Domyslne
        UTF8
        UTF_16LE
    End Enum

    Private Tablica_CRC As UInteger()

    Friend Function Oddaj_Encoding(Kodowanie As _Encoding_Enum) As System.Text.Encoding
        Select Case Kodowanie
            Case _Encoding_Enum.UTF8 : Return New System.Text.UTF8Encoding(False)
            Case _Encoding_Enum.UTF_16LE : Return System.Text.Encoding.Unicode
            Case Else : Return System.Text.Encoding.Default
        End Select
    End Function

    ''' <summary>
    ''' The CRC-32 (IEEE 802.3, as in zip) of the text's bytes in the given encoding, as a signed Integer: e.g.
    ''' "123456789" in UTF-8 gives &amp;HCBF43926 = -873187034.
    ''' </summary>
    Public Function JK_CRC32_Oddaj(Tekst As String, Kodowanie As _Encoding_Enum) As Integer
        If IsNothing(Tablica_CRC) Then
            Dim t(255) As UInteger
            For n As UInteger = 0 To 255
                Dim c As UInteger = n
                For k As Integer = 0 To 7
                    If (c And 1UI) <> 0 Then c = &HEDB88320UI Xor (c >> 1) Else c = c >> 1
                Next
                t(CInt(n)) = c
            Next
            Tablica_CRC = t
        End If
        Dim crc As UInteger = &HFFFFFFFFUI
        For Each b As Byte In Oddaj_Encoding(Kodowanie).GetBytes(If(Tekst, ""))
            crc = Tablica_CRC(CInt((crc Xor b) And &HFFUI)) Xor (crc >> 8)
        Next
        Return BitConverter.ToInt32(BitConverter.GetBytes(crc Xor &HFFFFFFFFUI), 0)
    End Function

End Module
