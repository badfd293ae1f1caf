Imports S9_Ambiente.Enumerador.Financeiro

''' <summary>
''' The card accounts (credit, debit and voucher card slips) of the cash register and card lists: the accounts
''' controller with the card kinds ticked in its filters.
''' </summary>
Public Class Classe_Financeiro_Contas_Cartoes
    Inherits Classe_Financeiro_Contas_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
        Pesquisa_Filtro.Tipo_Conta_Cartao_Credito = True
        Pesquisa_Filtro.Tipo_Conta_Cartao_Debito = True
        Pesquisa_Filtro.Tipo_Conta_Cartao_Convenio = True
    End Sub

End Class
