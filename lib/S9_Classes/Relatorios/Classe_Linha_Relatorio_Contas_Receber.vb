Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' A line of a list of accounts to receive (the grids the bank slips are printed from): the account (ID_Conta_Receber,
''' its Ordem) and the account itself (Conta_A_Receber), whose Boleto is the account when it is of the kind Boleto and
''' Nothing otherwise, so the slips are made only for those.
''' </summary>
Public Class Classe_Linha_Relatorio_Contas_Receber

    ''' <summary>An account to receive of the list.</summary>
    Public Class Conta_Receber

        Public Property Conta As Financeiro_Contas

        ''' <summary>The account when it is a bank slip (kind Boleto); Nothing otherwise.</summary>
        Public ReadOnly Property Boleto As Financeiro_Contas
            Get
                If Conta Is Nothing Then Return Nothing
                Return If(Conta.Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Boleto), Conta, Nothing)
            End Get
        End Property

    End Class

    Public Sub New()
    End Sub

    Public Sub New(Conta As Financeiro_Contas)
        ID_Conta_Receber = If(Conta Is Nothing, 0, Conta.Ordem)
        Conta_A_Receber = New Conta_Receber With {.Conta = Conta}
    End Sub

    Public Property ID_Conta_Receber As Integer
    Public Property Conta_A_Receber As New Conta_Receber

End Class
