Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Vendas_Relatorio_Testes

    <Fact>
    Public Sub Vendas_Por_Tipo_Recusam_Filial_Digitada_Que_Nao_Existe()
        Dim Relatorio As New Classe_Vendas_Relatorio(Tipo_Relatorio_Venda_Compra.Vendas) With {.Data_Inicial = #2026-12-01#, .Data_Final = #2026-12-18#}
        Relatorio.Detalhe_Filial.Desabilita_Buscas = True
        Relatorio.Detalhe_Filial.Valor_Chave = "77"
        Assert.Equal("Filial", Assert.Throws(Of Campo_Incorreto)(Sub() Relatorio.Pesquisar_Vendas()).Nome_Campo)
    End Sub

End Class
