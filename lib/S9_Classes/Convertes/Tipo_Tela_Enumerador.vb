Namespace Convertes

    ''' <summary>How a settings screen is open: only to look at (Consulta) or to change (Alteracao).</summary>
    Public Enum Tipo_Tela_Enumerador
        Consulta
        Alteracao
    End Enum

End Namespace
