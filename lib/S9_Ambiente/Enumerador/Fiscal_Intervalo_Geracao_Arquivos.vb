Namespace Enumerador

    <Flags>
    Public Enum Fiscal_Intervalo_Geracao_Arquivos
        Indefinido = 0
        COO = 1
        Por_Coo = 1
        Ano = 2
        Por_Data = 4
    End Enum

End Namespace
