Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios_Documentos
        Conta_Cliente
        Extrato_Cliente
        Extrato_Cliente_OS
        Extrato_Cliente_OS_Filtro
        Extrato_Fornecedor
        Recibo_Transferencia
    End Enum

End Namespace
