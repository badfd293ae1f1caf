Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cotacoes_Testes

    <Fact>
    Public Sub Cotacao_Exige_Moeda_Data_E_Valor_Acima_De_Zero()
        Classe_Cotacoes.Validar(New Cotacoes With {.Ordem_Moeda = 2, .Data = #2026-12-18#, .Cotacao = 5.4321D})

        Assert.Equal("Moeda", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Cotacoes.Validar(New Cotacoes With {.Data = #2026-12-18#, .Cotacao = 1D})).Nome_Campo)
        Assert.Equal("Data", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Cotacoes.Validar(New Cotacoes With {.Ordem_Moeda = 2, .Cotacao = 1D})).Nome_Campo)
        Assert.Equal("Cotação", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Cotacoes.Validar(New Cotacoes With {.Ordem_Moeda = 2, .Data = #2026-12-18#, .Cotacao = 0D})).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Cotacao_E_Digitada_E_Guardada_Com_Quatro_Casas()
        ' Quotes of 5,1234 and 6,0001 keep what was typed, as the quotes report prints them (N4).
        Assert.Contains("Casas_Decimais=""4"" Valor=""{Binding Linha.Cotacao}""", Campos_Ligados_Testes.Fonte("Tela_Cotacoes.xaml"))
        Assert.Matches("create table \[dbo\]\.\[Cotacoes\] \([^;]*\[Cotacao\] \[decimal\]\(18, 4\)", Sem_Servidor.Esquema)
    End Sub

    <Fact>
    Public Sub Data_Sem_Cotacao_Busca_Uma_Vez_E_Grava_A_Cotacao_Digitada()
        ' The date box shows Linha.Data; its handler, on each change, puts its date in the row and searches a new one.
        Dim Buscas = 0
        Dim Gravacao = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Cotacoes As New Classe_Cotacoes, Caixa As Date?, Ultima As Date?
                Dim Data_Mudou = Sub()
                                     If Cotacoes.Linha IsNot Nothing Then Cotacoes.Linha.Data = Caixa
                                     If Ultima = Caixa Then Exit Sub
                                     Ultima = Caixa
                                     If Caixa Is Nothing OrElse Buscas = 5 Then Exit Sub
                                     Buscas += 1
                                     Cotacoes.Acha1(Caixa.Value)
                                 End Sub
                Dim Mostrar As ComponentModel.PropertyChangedEventHandler = Sub(S, E)
                                                                                If E.PropertyName = "Linha" AndAlso Cotacoes.Linha IsNot Nothing Then AddHandler Cotacoes.Linha.PropertyChanged, Mostrar
                                                                                If Nullable.Equals(Caixa, Cotacoes.Linha?.Data) Then Exit Sub
                                                                                Caixa = Cotacoes.Linha?.Data
                                                                                Data_Mudou()
                                                                            End Sub
                AddHandler Cotacoes.PropertyChanged, Mostrar
                Cotacoes.Detalhe_Moeda.Valor_Chave = 3
                Caixa = #3/10/2026#
                Data_Mudou()
                Cotacoes.Linha.Cotacao = 5.1234D
                Cotacoes.Gravar_Linha()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Moedas", {New Moedas With {.Ordem = 3, .Codigo = 3, .Nome = "Euro"}}}})

        Assert.Equal(1, Buscas)
        Assert.Equal({3, #3/10/2026#, 5.1234D}, {"Ordem_Moeda", "Data", "Cotacao"}.Select(Function(C) Gravacao.Inserida("Cotacoes")(C)))
    End Sub

End Class
