''' <summary>What the next write does with a row kept outside a context: nothing, insert, update or delete it.</summary>
Public Enum Acao_Crud
    Nenhuma = 0
    Inclusao = 1
    Alteracao = 2
    Exclusao = 3
End Enum
