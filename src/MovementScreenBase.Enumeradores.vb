' Nests two enumerations in the abstract movement screen base class, and each Tipo_Troca member
' carries an EnumeradorAttribute that pairs a short code with a display phrase.
Imports JaltaRio_Funcoes

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Propriedades"

    ''' <summary>
    ''' Members run from 0 to 4 with no gaps.
    ''' </summary>
    Public Enum Abas_Movimento
        Prod_Serv = 0
        Recebimento = 1
        Entrega = 2
        Devolucao = 3
        Frete = 4
    End Enum

    Public Enum Tipo_Troca
        ''' <summary>
        ''' Each Nome starts with a Portuguese article, as in "o Vendedor 1".
        ''' </summary>
        <EnumeradorAttribute(Codigo:="C", Nome:="o [Cli_For]")> Cli_For = 0
        <EnumeradorAttribute(Codigo:="O", Nome:="a Operação")> Operacao = 1
        <EnumeradorAttribute(Codigo:="T", Nome:="a Tabela")> Tabela = 2
        <EnumeradorAttribute(Codigo:="V1", Nome:="o Vendedor 1")> Vendedor1 = 3
        <EnumeradorAttribute(Codigo:="V2", Nome:="o Vendedor 2")> Vendedor2 = 4
        <EnumeradorAttribute(Codigo:="CM", Nome:="o Comissionado")> Comissionado = 5
    End Enum

#End Region

End Class
