Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_Enumeratory
Imports KB_Struktury
Imports JK_Bibliotekax_4.KB_Enumeratory_I_Funkcje
Imports JK_Bibliotekax_4.KB_Struktury
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Komunikat
Imports JK_Bibliotekax_4.JK_Symbol_WalutyNET.SLWaluty_.SLWaluta_.Enumeratory
Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta


    Public GenerujDokumenty_BLAD As Boolean = False
    Public _load As Boolean = True
    Public _Wybrany_Format As Integer = 0
    Public _Czy_Kontrola_z_ZD As Boolean = False
    Public Przepisuj_nazwe_towaru_z_pliku_do_pozycji As Boolean = False
    Public _D_Wplywu_Now As Boolean = False
    ''' <summary>
    ''' The ArrayList is untyped and holds its items as Object, so readers must cast each one. It is
    ''' created with every Form1 instance, so it is never Nothing.
    ''' </summary>
    Dim parametry_Form6 As New ArrayList

    Dim Czy_Zmiana_Firmy As Boolean = False
    ''' <summary>
    ''' With no As clause and no initializer, this field is typed Object and every member access on
    ''' it is late-bound.
    ''' </summary>
    Dim Podmioty
    Public _numer_aktualnego_dokumentu As Integer = 0

    ''' <summary>
    ''' WithEvents lets Handles clauses in Form1 attach to this button's events. It is not created
    ''' here, so it stays Nothing until it is assigned.
    ''' </summary>
    Public WithEvents Button_DodajTowar_Wiele As System.Windows.Forms.Button

End Class
