''' <summary>
''' A Windows form that sets up a filterable product grid and, on a button click, builds a large
''' in-memory set of sample entities. The constructor builds a column list and passes it, with the
''' grid, the filter buttons, the filter text box and the refresh button, to a new JKDGV_Class.
''' Button1 creates 10,000 entities with ten addresses each and converts them to a DataSet. It then
''' builds one more entity with an attribute and a shipping address.
''' </summary>
Public Class Form8
    Private Sub Form8_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
    Public Sub New()


        ' To jest wymagane przez projektanta okna formularzy systemu Windows.
        InitializeComponent()

        ' Wstaw dowolny kod inicjujący wymagany po wywołaniu metody InitializeComponent().
        Dim Kolumny_Class_KolumnyDoUkrycia_DGV4_DGV_Filtr As New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class
        Kolumny_Class_KolumnyDoUkrycia_DGV4_DGV_Filtr.AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class() With {.DGV_DomyslnieWidoczna = True, .SQL_DataColumn_Alias = "Twr_twrID", .DGV_ColumnHeaderText = "Twr_twrID"})
        ' Joins the product code, EAN and catalogue number with CHAR(13) line breaks, and turns on
        ' WrapMode so the cell can show the three values stacked.
        Kolumny_Class_KolumnyDoUkrycia_DGV4_DGV_Filtr.AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class() With {.DGV_DomyslnieWidoczna = True, .DGV_WrapMode = True, .SQL_DataColumn_Select = "twr_kod + CHAR(13) + twr_ean + CHAR(13) + twr_numerkat", .SQL_DataColumn_Alias = "Kod_Ean_Kat", .DGV_ColumnHeaderText = "Kod towaru / EAN / Nr Kat"})
        Kolumny_Class_KolumnyDoUkrycia_DGV4_DGV_Filtr.AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class() With {.SQL_DataColumn_Select = "twr_kod", .SQL_DataColumn_Alias = "twr_kod", .DGV_ColumnHeaderText = "Kod towaru"})
        Kolumny_Class_KolumnyDoUkrycia_DGV4_DGV_Filtr.AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class() With {.SQL_DataColumn_Select = "Twr_KodDostawcy", .SQL_DataColumn_Alias = "Twr_KodDostawcy", .DGV_ColumnHeaderText = "Kod u dostawcy"})
        Kolumny_Class_KolumnyDoUkrycia_DGV4_DGV_Filtr.AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class() With {.DGV_DomyslnieWidoczna = True, .DGV_CellAlignment = DataGridViewContentAlignment.BottomRight, .DGV_WrapMode = True, .SQL_DataColumn_Select = "twr_nazwa", .SQL_DataColumn_Alias = "twr_nazwa", .DGV_ColumnHeaderText = "Nazwa towaru"})
        Kolumny_Class_KolumnyDoUkrycia_DGV4_DGV_Filtr.AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class() With {.SQL_DataColumn_Select = "twr_jm", .SQL_DataColumn_Alias = "twr_jm", .DGV_ColumnHeaderText = "J.M."})
        ' A space is inserted after each semicolon in the extra EAN list so wrapped text has
        ' points where it can break between codes.
        Kolumny_Class_KolumnyDoUkrycia_DGV4_DGV_Filtr.AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class() With {.SQL_DataColumn_Select = "replace(dbo.JK_EAN_x(CDN.Towary.Twr_TwrId),';','; ')", .SQL_DataColumn_Alias = "Eany_dodatkowe", .DGV_WrapMode = True, .DGV_ColumnHeaderText = "Eany dodatkowe"})

        ' The empty positional arguments leave those optional parameters at their defaults.
        Dim JKDGV_Class_DGV4_DGV_Filtr As New JK_Bibliotekax_4.JKDGV_Class(DGV, Kolumny_Class_KolumnyDoUkrycia_DGV4_DGV_Filtr, , Button_Towary_Filtruj, Button_Towary_FiltrujKasuj, TextBox_Filtruj, , Button_Odswiez)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        JK_Bibliotekax_4.Module_JK_Funkcje.oo()

        Dim Podmiot_Class_ As New JK_Bibliotekax_4.JK_Struktury.Podmioty_Class

        ' Keeps the progress bar's previous visibility so it can be restored after the loop.
        Dim _Enabled As Boolean = False
        If Not IsNothing(TS_ProgressBar) Then
            _Enabled = TS_ProgressBar.Visible
            TS_ProgressBar.Visible = True
        End If
        ' The counter has to exceed the step before DoEvents runs and the counter resets. With a
        ' step of 500, that happens every 501 iterations, or 19 times over 10,000. The next line
        ' sets a floor of 10 on the step.
        Dim _Progres As Int32 = 0, _Progres_Step As Int32 = 500
        If _Progres_Step < 10 Then _Progres_Step = 10


        For i = 1 To 10000
            _Progres += 1
            If _Progres > _Progres_Step Then
                Application.DoEvents()
                _Progres = 0
            End If

            Dim Podmioty_Class_Podmiot_ As New JK_Bibliotekax_4.JK_Struktury.Podmiot
            With Podmioty_Class_Podmiot_
                .Nazwa = "nazwaaaaaaa " & i
                .Nip = "1111111111"

                ' Each entity gets ten addresses, giving 100,000 address objects in total.
                For i2 = 1 To 10
                    Dim Adres_Class_Adres_ As New JK_Bibliotekax_4.JK_Struktury.Adresy_Class.Adres
                    Adres_Class_Adres_.Miasto = "wrocek " & i2
                    Adres_Class_Adres_.Ulica = "Nowo " & i2

                    Podmioty_Class_Podmiot_.Adresy_Class.Adres_AddNew(Adres_Class_Adres_)
                Next
            End With
            Podmiot_Class_.AddNew(Podmioty_Class_Podmiot_)
        Next
        ' Restores the saved visibility, then pumps messages so the UI can repaint before the
        ' conversion starts.
        If Not IsNothing(TS_ProgressBar) Then TS_ProgressBar.Visible = _Enabled
        Application.DoEvents()


        ' Converts the whole collection to a DataSet, passing the progress bar along with it.
        Dim DS = JK_Bibliotekax_4.JK_Stuktury_do_Tabel.Podmioty2DataSet(Podmiot_Class_, TS_ProgressBar)


        JK_Bibliotekax_4.Module_JK_Funkcje.oo()


        ' This entity is built separately and is not added to Podmiot_Class_.
        Dim Podmiot_Class_Podmiot_zPodmiotow As New JK_Bibliotekax_4.JK_Struktury.Podmiot
        Dim Atrybut_Class_Atrybut_zAtrybutow As New JK_Bibliotekax_4.JK_Struktury.Atrybuty_Class.Atrybut
        Atrybut_Class_Atrybut_zAtrybutow.ID = 1
        Podmiot_Class_Podmiot_zPodmiotow.Atrybuty_Class.DodajAtrybut(Atrybut_Class_Atrybut_zAtrybutow)

        Podmiot_Class_Podmiot_zPodmiotow.Adresy_Class.Adres_AddNew(New JK_Bibliotekax_4.JK_Struktury.Adresy_Class.Adres With {.TypAdresu = JK_Bibliotekax_4.JK_Struktury.Adresy_Class.Adres._TypAdresu.Wysylki})


    End Sub

    Private Sub DGV_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellContentClick

    End Sub

    Private Sub DGV_SelectionChanged(sender As Object, e As EventArgs) Handles DGV.SelectionChanged

    End Sub
End Class
