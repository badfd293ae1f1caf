Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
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

    <Fact>
    Public Sub Centro_Grava_So_A_Divisao_Que_Soma_100_Por_Cento()
        ' Loja Norte split as the screen adds it (Vendas 70 %, Oficina 80 %): over 100 % the save refuses "Percentual Maior",
        ' short of it "Percentual Menor", before anything is written; Vendas 60 % and Oficina 40 % are written with the centre.
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Centro As New Classe_Centro_Custo
                                                                Centro.Nova_Linha()
                                                                Centro.Linha.Codigo = "1"
                                                                Centro.Linha.Nome = "Loja Norte"
                                                                Dim Vendas As New View_Centro_Custo_Departamento With {.Ordem_Departamento = 1, .Nome_Departamento = "Vendas", .Percentual = 70D}
                                                                Dim Oficina As New View_Centro_Custo_Departamento With {.Ordem_Departamento = 2, .Nome_Departamento = "Oficina", .Percentual = 80D}
                                                                Centro.Controlador_Departamento.Lista.Add(Vendas)
                                                                Centro.Controlador_Departamento.Lista.Add(Oficina)
                                                                Assert.Equal("Percentual Maior", Assert.Throws(Of Campo_Incorreto)(Sub() Centro.Gravar_Linha()).Nome_Campo)
                                                                Oficina.Percentual = 20D
                                                                Assert.Equal("Percentual Menor", Assert.Throws(Of Campo_Incorreto)(Sub() Centro.Gravar_Linha()).Nome_Campo)
                                                                Vendas.Percentual = 60D
                                                                Oficina.Percentual = 40D
                                                                Centro.Gravar_Linha()
                                                            End Sub)
        Assert.Equal("Loja Norte", Servidor.Inserida("Centro_Custo")("Nome"))
        Assert.Equal(1, Servidor.Comandos.Where(Function(C) C.StartsWith("INSERT [dbo].[Centro_Custo](")).Count())
        Assert.Equal(60D, CDec(Servidor.Inserida("View_Centro_Custo_Departamento")("Percentual")))
    End Sub

End Class
