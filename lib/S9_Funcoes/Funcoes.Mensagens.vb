Partial Public Module Funcoes

    ''' <summary>The warning a search screen shows when its search finds nothing.</summary>
    Public Const Mensagem_Nenhum_Registro_Encontrado As String = "Nenhum registro encontrado."

End Module
