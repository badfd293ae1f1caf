Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Financeiro_Contas_Consumo_Testes

    <Fact>
    Public Sub Conta_De_Consumo_Entra_Depois_Da_Emissao_E_Consome_Ate_O_Total()
        Dim Controlador As New Classe_Contas_Consumo
        Controlador.Linha = New Contas_Consumo With {.Tipo_Consumo = "06", .Ordem_Cli_For = 4, .NF_Numero = "1234", .Classe_Documento = "01",
                                                    .Situacao_Documento = "00", .Data_Emissao = New Date(2026, 3, 10), .Data_Entrada = New Date(2026, 3, 9),
                                                    .Valor_Nota = 200D, .Valor_Consumido = 180D}
        Assert.Equal("Entrada", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar()).Nome_Campo)

        Controlador.Linha.Data_Entrada = New Date(2026, 3, 12)
        Controlador.Linha.Valor_Consumido = 200.01D
        Assert.Equal("Consumido", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar()).Nome_Campo)

        Controlador.Linha.Valor_Consumido = 200D
        Controlador.Linha.NF_Numero = ""
        Assert.Equal("Nota Fiscal", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Validar()).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Conta_De_Consumo_Grava_Com_Tipo_Classe_E_Situacao_Das_Listas_Da_Tela()
        Dim Tipo = S9_Ambiente.Ambiente.Grupo_Dados("Tipos_Consumo")(0)
        Dim Classe = S9_Ambiente.Ambiente.Grupo_Dados("Classe_Documento_Contas_Consumo_Itens")(0)
        Dim Situacao = S9_Ambiente.Ambiente.Grupo_Dados("Situacao_Documento")(0)
        Dim Controlador As New Classe_Contas_Consumo
        Controlador.Linha = New Contas_Consumo With {.Tipo_Consumo = Tipo.Codigo, .Ordem_Cli_For = 4, .NF_Numero = "1234", .Classe_Documento = Classe.Codigo,
                                                    .Situacao_Documento = Situacao.Codigo, .Data_Emissao = New Date(2026, 3, 10), .Data_Entrada = New Date(2026, 3, 12),
                                                    .Valor_Nota = 200D, .Valor_Consumido = 180D}
        Controlador.Validar()
        Assert.Equal({"06", "01", "00"}, {Tipo.Codigo, Classe.Codigo, Situacao.Codigo})
    End Sub

End Class
