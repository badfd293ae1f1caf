Namespace Enumerador.Movimento

    ''' <summary>
    ''' How the goods of an import declaration were imported (View_Movimento_Prod_Serv_DI.Forma_Importacao): the NF-e
    ''' layout's codes 1 to 3; on behalf of others or by order the acquirer's CNPJ and state are asked for.
    ''' </summary>
    Public Enum Forma_Importacao
        <Enumerador("1", "Por Conta Própria")> Conta_Propria
        <Enumerador("2", "Por Conta e Ordem")> Conta_E_Ordem
        <Enumerador("3", "Por Encomenda")> Encomenda
    End Enum

End Namespace
