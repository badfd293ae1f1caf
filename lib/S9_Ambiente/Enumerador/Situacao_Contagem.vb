Namespace Enumerador

    ''' <summary>The situation of a stock count (Contagem_Estoque.Situacao holds its code).</summary>
    Public Enum Situacao_Contagem
        Iniciada
        Concluida
    End Enum

End Namespace
