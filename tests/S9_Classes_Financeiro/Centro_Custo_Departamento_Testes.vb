Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Centro_Custo_Departamento_Testes

    ''' <summary>
    ''' The department typed on a share of the cost centre (RH's, opened) is the share's department at once: the screen
    ''' finds by it the share that department already has (Vendas) and changes that one, not RH's.
    ''' </summary>
    <Fact>
    Public Sub Departamento_Digitado_Na_Divisao_E_O_Da_Linha()
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Divisao As New Classe_Centro_Custo_Departamento
                                                 Divisao.Acha1(Function(D) D.Ordem = 1, Nothing, True)
                                                 Divisao.Detalhe_Departamento.Valor_Chave = "VE"
                                                 Assert.Equal(2, Divisao.Linha.Ordem_Departamento)
                                             End Sub, New Dictionary(Of String, IEnumerable) From {
                                                 {"View_Centro_Custo_Departamento", {New View_Centro_Custo_Departamento With {.Ordem = 1, .Ordem_Centro_Custo = 10, .Ordem_Departamento = 1, .Codigo_Departamento = "RH", .Percentual = 40D}}},
                                                 {"Departamentos", {New Departamentos With {.Ordem = 2, .Codigo = "VE", .Nome = "Vendas"}}}})
    End Sub

End Class
