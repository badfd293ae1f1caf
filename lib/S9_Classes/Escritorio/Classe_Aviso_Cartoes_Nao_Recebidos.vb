Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>Card receivables of the branch (accounts of a card administrator) due up to today and not received from the administrator.</summary>
Public Class Classe_Aviso_Cartoes_Nao_Recebidos
    Inherits Classe_Aviso_Financeiro

    Protected Overrides Function Filtrar(Contas As IQueryable(Of Financeiro_Contas)) As IQueryable(Of Financeiro_Contas)
        Dim Receber = Codigo(Pagar_Receber.Receber)
        Return Contas.Where(Function(C) C.Pagar_Receber = Receber AndAlso C.Ordem_Administradora_Cartao <> 0)
    End Function

End Class
