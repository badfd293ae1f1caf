Namespace Enumerador

    Public Enum Tipos_Cliente
        <Enumerador("F")> Fornecedor
        <Enumerador("C")> Cliente
        <Enumerador("S")> COMISSIONADO
        <Enumerador("R")> Revendedor
        <Enumerador("O")> Outros
        <Enumerador("U")> Funcionario
    End Enum

End Namespace
