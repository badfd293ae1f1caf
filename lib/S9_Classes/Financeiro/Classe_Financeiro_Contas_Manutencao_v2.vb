Imports System.Collections.ObjectModel
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The accounts of the payables/receivables maintenance: the accounts controller with the receipt of the accounts
''' settled.
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_v2
    Inherits Classe_Financeiro_Contas_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>Reads the account Ordem (in a fresh context with Novo_Contexto).</summary>
    Public Overloads Function Acha1(Ordem As Integer, Novo_Contexto As Boolean) As Boolean
        Return MyBase.Acha1(Ordem, Nothing, Novo_Contexto)
    End Function

    ''' <summary>
    ''' The receipt of the accounts settled (paid by a supplier's receipt when the accounts are payables), with the
    ''' balance still open of the customer when Incluir_Saldo_Futuro.
    ''' </summary>
    Public Function Gerar_Recibo(Contas As ObservableCollection(Of IFinanceiro_Contas), Incluir_Saldo_Futuro As Boolean,
                                 Optional Editavel As Boolean = False, Optional Obriga_Imprimir As Boolean = False) As Classe_Financeiro_Recibos
        Dim Recibo As New Classe_Financeiro_Recibos(Tela_Origem, Tipo_RecPag = Pagar_Receber.Pagar, False, False, Editavel, False, Obriga_Imprimir)
        If Incluir_Saldo_Futuro AndAlso Contas.Count > 0 Then
            Dim Cli_For = Contas(0).Ordem_Cli_For
            Dim Codigo_RecPag = Codigo_Pagar_Receber
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Recibo.Lista_Contas_Em_Aberto = Contexto_Lista.Set(Of Financeiro_Contas)().
                Where(Function(C) C.Ordem_Cli_For = Cli_For AndAlso C.Pagar_Receber = Codigo_RecPag AndAlso C.Situacao = Aberto).ToList()
        End If
        Recibo.Gerar(Contas, Incluir_Saldo_Futuro)
        Return Recibo
    End Function

End Class
