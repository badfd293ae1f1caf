Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The sales a service order's items were imported into (table Movimento_Ordem_Servico_Importada), read for the
''' order Ordem_Movimento_Ordem_Servico.
''' </summary>
Public Class Classe_Movimento_Ordem_Servico_Importada
    Inherits S9Classe_Dados(Of Movimento_Ordem_Servico_Importada)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The service order whose imports are read.</summary>
    Public Property Ordem_Movimento_Ordem_Servico As Integer

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem_OS = Ordem_Movimento_Ordem_Servico
        Return Contexto_Pesquisa.Set(Of Movimento_Ordem_Servico_Importada)().Where(Function(I) I.Ordem_Movimento_Ordem_Servico = Ordem_OS).OrderBy(Function(I) I.Ordem)
    End Function

End Class
