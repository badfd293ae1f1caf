Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Deletes a price table (Tabelas_Preco) with the prices of the products in it (Prod_Serv_Precos).
''' Lista holds the price tables to choose from; Ordem_Tabela_Preco is the one chosen.
''' </summary>
Public Class Classe_Apagar_Tabela_Preco
    Inherits S9Classe_Dados(Of Tabelas_Preco)

    ''' <summary>Raised, on the deleting thread, when the table and its prices are gone.</summary>
    Public Event Exclusao_Terminou()

    Private _Ordem_Tabela_Preco As Integer

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Sem_Rastreamento:=True, Sem_Evento:=True)
    End Sub

    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
        End Set
    End Property

    ''' <summary>The price tables, by name.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Contexto_Pesquisa.Set(Of Tabelas_Preco)().OrderBy(Function(T) T.Nome)
    End Function

    ''' <summary>
    ''' Starts deleting the chosen table and its prices (in one transaction) on another thread;
    ''' Exclusao_Terminou follows, also when the database refused (Mensagem_Erro then tells why).
    ''' </summary>
    Public Sub Apagar_Tabela_Preco()
        Dim Ordem = Ordem_Tabela_Preco
        Mensagem_Erro = ""
        Task.Run(Sub()
                     Try
                         Apagar(Ordem)
                     Catch ex As Exception
                         Mensagem_Erro = ex.Message
                     Finally
                         RaiseEvent Exclusao_Terminou()
                     End Try
                 End Sub)
    End Sub

    ''' <summary>Why the last deletion failed ("" when it did not).</summary>
    Public Property Mensagem_Erro As String = ""

    Private Sub Apagar(Ordem As Integer)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)()
            Precos.RemoveRange(Precos.Where(Function(P) P.Ordem_Tabela_Preco = Ordem).ToList())
            Dim Tabelas = Contexto.Set(Of Tabelas_Preco)()
            Tabelas.RemoveRange(Tabelas.Where(Function(T) T.Ordem = Ordem).ToList())
            Salvar(Contexto, True)
        End Using
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Atualizar:=True, Sem_Rastreamento:=True, Sem_Evento:=True)
    End Sub

End Class
