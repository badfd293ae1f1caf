Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Declaracao_Importacao_Testes

    <Fact>
    Public Sub Adquirente_So_Exigido_Na_Importacao_Por_Conta_De_Terceiros()
        Dim DI As New View_Movimento_Prod_Serv_DI With {.Numero_DI = "2401234567", .Data_Registro = #1/5/2024#, .Ordem_Exportador = 3,
                                                         .Local_Desembaraco = "Santos", .UF_Desembaraco = "SP", .Data_Desembaraco = #1/8/2024#,
                                                         .Via_Transporte = "1", .Forma_Importacao = "1"}
        Classe_Movimento_Prod_Serv_DI.Validar(DI)
        DI.Forma_Importacao = "2"
        Assert.Equal("CNPJ Adquirente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_DI.Validar(DI)).Nome_Campo)
        DI.Ordem_Exportador = 0
        Assert.Equal("Fornecedor", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_DI.Validar(DI)).Nome_Campo)

        Dim Adicao As New View_Movimento_Prod_Serv_DI_Adicao With {.Numero_Adicao = 1, .Numero_Sequencia = 1}
        Assert.Equal("Fabricante", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_DI_Adicao.Validar(Adicao)).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Listas_Da_Tela_Da_Declaracao_Dao_Os_Codigos_Que_A_Gravacao_Le()
        Dim Formas = Classe_Movimento_Prod_Serv_DI.Formas_Importacao
        Assert.Equal(13, Classe_Movimento_Prod_Serv_DI.Vias_Transporte.Count)
        Dim DI As New View_Movimento_Prod_Serv_DI With {.Numero_DI = "2401234567", .Data_Registro = #1/5/2024#, .Ordem_Exportador = 3,
                                                         .Local_Desembaraco = "Santos", .UF_Desembaraco = Classe_Frete.Estados_Brasil.First(Function(U) U = "SP"),
                                                         .Data_Desembaraco = #1/8/2024#,
                                                         .Via_Transporte = CStr(Classe_Movimento_Prod_Serv_DI.Vias_Transporte.First(Function(V) V.Nome = "Marítima").Codigo),
                                                         .Forma_Importacao = CStr(Formas.First(Function(F) F.Nome = "Por Conta Própria").Codigo)}
        Classe_Movimento_Prod_Serv_DI.Validar(DI)
        DI.Forma_Importacao = CStr(Formas.First(Function(F) F.Nome = "Por Encomenda").Codigo)
        DI.CNPJ_Adquirente = "11222333000181"
        Assert.Equal("UF Adquirente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_DI.Validar(DI)).Nome_Campo)
    End Sub

End Class
