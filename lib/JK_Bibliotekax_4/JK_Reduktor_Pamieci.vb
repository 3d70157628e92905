''' <summary>Zwalnianie pamięci po dużych operacjach (po każdym dokumencie, towarze, wczytaniu pliku).</summary>
Public Module JK_Reduktor_Pamieci

    ''' <summary>Pełne odśmiecanie: zbiera nieużywane obiekty, wykonuje ich finalizatory i zbiera je ponownie.</summary>
    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

End Module
