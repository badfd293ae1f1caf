Namespace Enumerador

    Public Enum Tipos_Cliente
        <Enumerador("F")> Fornecedor
        <Enumerador("C")> Cliente
        <Enumerador("S")> COMISSIONADO
    End Enum

End Namespace
