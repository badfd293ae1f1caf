Imports System.Text.RegularExpressions
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Busca_Cheques_Carnes_Testes

    <Fact>
    Public Sub Cheques_E_Carnes_Lidos_Buscam_So_As_Suas_Contas()
        Dim Chave As String = "237000120180001254000000123456"
        Dim Contas = {
            New Financeiro_Contas With {.Ordem = 2, .Cheque_Chave_Unica = Chave},
            New Financeiro_Contas With {.Ordem = 3, .Cheque_Chave_Unica = "341000120180001254000000999999"},
            New Financeiro_Contas With {.Ordem = 15}}.AsQueryable()
        Dim Filtro As New Classe_Financeiro_Contas_Filtros_v2
        Filtro.Lista_Cheques_Carnes.AddRange({Chave, "15"})

        Assert.Equal({2, 15}, Filtro.Aplicar(Contas).Select(Function(C) C.Ordem).OrderBy(Function(O) O).ToArray())
    End Sub

    ''' <summary>
    ''' The returns and the write-off hide the situation boxes and tick the situations of the titles they take: the
    ''' search's box of each is bound to the filter, which counts it as a situation ticked and searches its titles.
    ''' </summary>
    <Fact>
    Public Sub Caixas_Das_Situacoes_Dos_Titulos_No_Banco_Buscam_Os_Seus()
        Dim Xaml = Campos_Ligados_Testes.Fonte("Tela_Financeiro_Contas_Busca_v2.xaml")
        Dim Codigo = Function(S As Situacao_Conta) Classe_Financeiro_Contas_Filtros_v2.Codigo(S)
        Dim Contas = {New Financeiro_Contas With {.Ordem = 1, .Situacao = Codigo(Situacao_Conta.Depositada)},
                      New Financeiro_Contas With {.Ordem = 2, .Situacao = Codigo(Situacao_Conta.EM_CUSTODIA)},
                      New Financeiro_Contas With {.Ordem = 3, .Situacao = Codigo(Situacao_Conta.DESCONTADO)},
                      New Financeiro_Contas With {.Ordem = 4, .Situacao = Codigo(Situacao_Conta.Em_Aberto)}}.AsQueryable()
        For Each Caso In {New With {.Caixa = "Depositado", .Ordem = 1}, New With {.Caixa = "Custodiado", .Ordem = 2}, New With {.Caixa = "Descontado", .Ordem = 3}}
            Dim Ligada = Regex.Match(Xaml, "x:Name=""Valor_Situacoes_" & Caso.Caixa & """[^>]*IsChecked=""\{Binding Pesquisa_Filtro\.(\w+)\}""")
            Assert.True(Ligada.Success, Caso.Caixa)
            Dim Filtro As New Classe_Financeiro_Contas_Filtros_v2
            GetType(Classe_Financeiro_Contas_Filtros_v2).GetProperty(Ligada.Groups(1).Value).SetValue(Filtro, True, Nothing)
            Assert.True(Filtro.Existe_Situacao_Marcada, Caso.Caixa)
            Assert.Equal({Caso.Ordem}, Filtro.Aplicar(Contas).Select(Function(C) C.Ordem).ToArray())
        Next
    End Sub

    ''' <summary>
    ''' The card take-out ticks the filter's emission dates and its date boxes are bound to them: slips of 01/03 and 05/03,
    ''' 05/03 to 05/03 typed, find the one of 05/03.
    ''' </summary>
    <Fact>
    Public Sub Datas_Da_Retirada_De_Cartoes_Buscam_So_As_Do_Periodo()
        Dim Xaml = Campos_Ligados_Testes.Fonte("UC_Financeiro_Minha_Lista_Busca_Cartoes_Filtros.xaml")
        Dim Contas = {New Financeiro_Contas With {.Ordem = 1, .Data_Emissao = #3/1/2026#},
                      New Financeiro_Contas With {.Ordem = 2, .Data_Emissao = #3/5/2026#}}.AsQueryable()
        Dim Filtro As New Classe_Financeiro_Contas_Filtros_v2 With {.Check_Emissao = True}
        For Each Caixa In {"Data_Inicio", "Data_Fim"}
            Dim Ligada = Regex.Match(Xaml, "x:Name=""" & Caixa & """[^>]*Data_Selecionada=""\{Binding Pesquisa_Filtro\.(\w+)\}""")
            Assert.True(Ligada.Success, Caixa)
            GetType(Classe_Financeiro_Contas_Filtros_v2).GetProperty(Ligada.Groups(1).Value).SetValue(Filtro, #3/5/2026#, Nothing)
        Next
        Assert.Equal({2}, Filtro.Aplicar(Contas).Select(Function(C) C.Ordem).ToArray())
    End Sub

End Class
