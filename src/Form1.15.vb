<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Declared without an As clause, so the field is Object and every member access on it is
    ''' late-bound. This compiles only with Option Strict Off.
    ''' </summary>
    Dim Podmioty

End Class
