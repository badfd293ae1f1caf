Partial Public Module Ambiente

    ''' <summary>The program module running (Ambiente.Tipo_Modulo.S9_Gestao ...).</summary>
    Public Property Tipo_Modulo As Global.S9_Ambiente.Enumerador.Tipo_Modulo = Global.S9_Ambiente.Enumerador.Tipo_Modulo.S9_Menu_Inicial

End Module
