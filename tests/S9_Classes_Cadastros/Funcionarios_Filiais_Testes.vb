Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Funcionarios_Filiais_Testes

    <Fact>
    Public Sub O_Assistente_Copia_As_Configuracoes_Da_Filial_De_Origem_Mas_Nao_A_Chave_O_Codigo_E_O_Nome()
        Dim Origem As New Filiais With {.Ordem = 1, .Codigo = "1", .Nome = "Matriz", .UF = "SP", .Financeiro_Multa = 2D, .Somente_Dias_Abertos = True, .Ordem_Operacao_Estadual = 7}
        Dim Destino As New Filiais With {.Ordem = 5, .Codigo = "5", .Nome = "Loja 5", .UF = "RJ"}

        Classe_Assistente_Nova_Filial.Copiar_Configuracoes(Origem, Destino)

        Assert.Equal({5, "5", "Loja 5"}, New Object() {Destino.Ordem, Destino.Codigo, Destino.Nome})
        Assert.Equal({"SP", "2", "True", "7"}, New String() {Destino.UF, Destino.Financeiro_Multa.ToString(), Destino.Somente_Dias_Abertos.ToString(), Destino.Ordem_Operacao_Estadual.ToString()})
    End Sub

    ''' <summary>
    ''' The employees search, the add-employees panel and the members of the groups added, with branch 7 in their branch
    ''' box, read the employees who may log into it (Funcionarios_Filiais).
    ''' </summary>
    <Fact>
    Public Sub Buscas_De_Funcionarios_Leem_Os_Da_Filial_Escolhida()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Controlador As New Classe_Funcionarios
                Controlador.Controlador_Filtro.Detalhe_Filial.Valor_Salvar = 7
                Controlador.Pesquisar("")
                Dim Painel As New Classe_Adicionar_Funcionarios(Nothing)
                Painel.Controlador_Filtro.Detalhe_Filiais.Valor_Salvar = 7
                Painel.Pesquisar_Funcionarios("")
                Dim Grupos As New Classe_Adicionar_Grupos_Funcionarios(Nothing)
                Grupos.Controlador_Filtro.Detalhe_Filiais.Valor_Salvar = 7
                Grupos.Incluir_Lista({New Grupos_Funcionarios With {.Ordem = 1}})
            End Sub)
        Assert.Equal(3, Servidor.Comandos.Where(Function(C) C.Contains("FROM [dbo].[Funcionarios] AS [Extent1]") AndAlso C.Contains("[dbo].[Funcionarios_Filiais]")).Count())
    End Sub

End Class
