Partial Public Module JK_Module1

    ''' <summary>The program's registered settings (name, default, group, editor, allowed values); filled by the main form's constructor.</summary>
    Public MyApp_Par_Dodatkowe As New JK_Struktury.MyApp_Par_Dodatkowe_Class

End Module
