Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Etiqueta_Mala_Relatorio_Testes

    <Fact>
    Public Sub Etiquetas_Seguem_O_CEP_Ate_A_Quantidade_Com_Os_Campos_Do_Destinatario_Do_Cliente_E_Da_Filial()
        Dim Campos As New List(Of Layout_Impressao_Campos) From {
            New Layout_Impressao_Campos With {.Linha = "1", .Coluna = "0", .Tipo_Campo = "1", .Campo_Banco = "Nome"},
            New Layout_Impressao_Campos With {.Linha = "2", .Coluna = "0", .Tipo_Campo = "1", .Campo_Banco = "CEP"},
            New Layout_Impressao_Campos With {.Linha = "2", .Coluna = "10", .Tipo_Campo = "1", .Campo_Banco = "Estado"},
            New Layout_Impressao_Campos With {.Linha = "3", .Coluna = "0", .Tipo_Campo = "0", .Campo_Nome = "Rem.:"},
            New Layout_Impressao_Campos With {.Linha = "3", .Coluna = "6", .Tipo_Campo = "1", .Tabela_Banco = "Filiais", .Campo_Banco = "CNPJ"}}
        Dim Linhas As New List(Of View_Mala_Direta_Manutencao) From {
            New View_Mala_Direta_Manutencao With {.Ordem = 1, .Nome = "Sr. Ana", .CEP = "80000-000", .Ordem_Cli_For = 7},
            New View_Mala_Direta_Manutencao With {.Ordem = 2, .Nome = "Bia", .CEP = "01000-000"},
            New View_Mala_Direta_Manutencao With {.Ordem = 3, .Nome = "Caio", .CEP = "90000-000"}}
        Dim Clientes As New Dictionary(Of Integer, Cli_For) From {{7, New Cli_For With {.Ordem = 7, .Nome = "Loja Azul", .Estado = "PR"}}}
        Dim Filial As New Filiais With {.Nome = "Matriz", .CNPJ = "12.345.678/0001-90"}

        Dim Etiquetas = Classe_Layout_Impressao_Relatorio_Etiqueta_Mala.Etiquetas_Impressas(Linhas, Clientes, Filial, Campos, Tipo_Relatorio_Impressao_Etiquetas_Ordem.CEP, 2)

        Assert.Equal({"Bia" & vbLf & "01000-000 " & vbLf & "Rem.: 12.345.678/0001-90",
                      "Sr. Ana" & vbLf & "80000-000 PR" & vbLf & "Rem.: 12.345.678/0001-90"}, Etiquetas)
    End Sub

    <Fact>
    Public Sub Sem_Quantidade_Nao_Imprime()
        Dim Controlador As New Classe_Layout_Impressao_Relatorio_Etiqueta_Mala

        Dim Erro = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Controlador.Imprimir(1))

        Assert.Equal("Quantidade de etiquetas", Erro.Nome_Campo)
    End Sub

End Class
