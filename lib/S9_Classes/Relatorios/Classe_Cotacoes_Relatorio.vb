Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the currency quotes: the quotes of the currency chosen in Detalhe_Moeda_Cotacao (of
''' every currency when none is chosen), by currency, the newest first.
''' </summary>
Public Class Classe_Cotacoes_Relatorio
    Inherits S9Classe_Dados(Of Cotacoes)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Detalhe_Moeda_Cotacao As New Detalhes_Sub_Tabela(Of Moedas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem_Moeda = CInt(If(Detalhe_Moeda_Cotacao.Valor_Salvar, 0))
        Return From Cotacao In Contexto_Pesquisa.Set(Of Cotacoes)()
               Join Moeda In Contexto_Pesquisa.Set(Of Moedas)() On Cotacao.Ordem_Moeda Equals Moeda.Ordem
               Where Ordem_Moeda = 0 OrElse Cotacao.Ordem_Moeda = Ordem_Moeda
               Order By Moeda.Codigo, Cotacao.Data Descending
               Select New Linha_Cotacao_Relatorio With {.Moeda = Moeda.Nome, .Data = Cotacao.Data, .Cotacao = Cotacao.Cotacao}
    End Function

    ''' <summary>Reads the quotes of the filter (Pesquisa_Concluida follows) and opens their report when the search succeeds.</summary>
    Public Sub Pesquisar_Cotacoes()
        _Erro_Pesquisa = Nothing
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, False, True)
        If _Erro_Pesquisa Is Nothing Then Relatorio.Abrir(Lista, Modelo())
    End Sub

    Private _Erro_Pesquisa As Exception

    Private Sub Guarda_Erro_Pesquisa(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Me.Pesquisa_Concluida
        _Erro_Pesquisa = e.Exception
    End Sub

    Public Function Modelo() As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio("Relatório de Cotações") With {.Campo_Grupo = "Moeda", .Titulo_Grupo = "Moeda: "}
        Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cotacao", "Cotação", "N4")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

End Class
