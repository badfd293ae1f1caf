Imports S9_Classe_Dados

''' <summary>The collection steps of invoices due up to today (the collection details notice), the oldest first.</summary>
Public Class Classe_Aviso_Cobranca_Detalhes
    Inherits Classe_Aviso_Lista(Of View_Financeiro_Cobranca_Passos)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Amanha = Date.Today.AddDays(1)
        Return Contexto_Pesquisa.Set(Of View_Financeiro_Cobranca_Passos)().Where(Function(P) P.Data_Vencimento < Amanha).OrderBy(Function(P) P.Data_Vencimento)
    End Function

End Class
