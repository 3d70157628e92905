Imports JK_XML2OPT_PZ

''' <summary>Rules of the decoded document that every format and the import rest on.</summary>
Public Class RegulyTests

    <Fact>
    Public Sub Sprawdz_Flage_VAT_rozpoznaje_NP_ZW_i_stawki()
        ' A trailing dot in "np." and the spaces around " zw " are still recognised, and a numeric
        ' rate such as 23 gives flag 2.
        Assert.Equal(4, JK_Module_XML2OPT_PZ.Sprawdz_Flage_VAT("np."))
        Assert.Equal(1, JK_Module_XML2OPT_PZ.Sprawdz_Flage_VAT(" zw "))
        Assert.Equal(2, JK_Module_XML2OPT_PZ.Sprawdz_Flage_VAT("23"))
    End Sub

    <Fact>
    Public Sub Pozycja_Ustaw_wartosc_pola_zmienia_tylko_wskazana_pozycje()
        Dim d As New JK_Module_XML2OPT_PZ._Dokument
        d.DodajPozycje(New JK_Module_XML2OPT_PZ.InvoiceLine With {.Mapowania_DGV_RowID = 1, .JM = "SZT"})
        d.DodajPozycje(New JK_Module_XML2OPT_PZ.InvoiceLine With {.Mapowania_DGV_RowID = 2, .JM = "SZT"})
        ' 2 is the Mapowania_DGV_RowID, not a list index: the second line, at index 1, changes and
        ' is returned, while the first keeps SZT.
        Dim p = d.Pozycja_Ustaw_wartosc_pola(2, "JM", "KG")
        Assert.Equal("KG", p.JM)
        Assert.Equal("SZT", d.Pozycje(0).JM)
        Assert.Equal("KG", d.Pozycje(1).JM)
    End Sub

End Class
