Imports S9_Ambiente
Imports S9_Classes
Imports Xunit

Public Class Vendas_De_Produtos_Por_Cliente_Relatorio_Testes

    <Fact>
    Public Sub Falha_Da_Pesquisa_Vai_Para_A_Tela_E_So_Sobe_Se_Nao_For_Tratada()
        Dim Conexao_Anterior = Ambiente.Banco_Dados.Conexao_Shop9
        Try
            Ambiente.Banco_Dados.Conexao_Shop9 = ""
            Dim Relatorio As New Classe_Vendas_De_Produtos_Por_Cliente_Relatorio With {.Data_Inicial = #2026-12-01#, .Data_Final = #2026-12-18#}
            Dim Erro As Exception = Nothing
            Dim Tratar = True
            AddHandler Relatorio.Pesquisa_Concluida, Sub(s, e)
                                                         Erro = e.Exception
                                                         e.Handled = Tratar
                                                     End Sub
            Relatorio.Pesquisar_Vendas()
            Assert.IsType(Of ArgumentException)(Erro)
            Assert.Empty(Relatorio.Lista)

            Tratar = False
            Assert.Throws(Of ArgumentException)(Sub() Relatorio.Pesquisar_Vendas())
        Finally
            Ambiente.Banco_Dados.Conexao_Shop9 = Conexao_Anterior
        End Try
    End Sub

End Class
