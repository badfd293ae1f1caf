Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

''' <summary>
''' The registers refuse a blank required field, before anything is written, under the name their screen marks.
''' </summary>
Public Class Campos_Obrigatorios_Testes

    Private Shared Function Recusa(Gravar As Action) As String
        Return Assert.Throws(Of Campo_Obrigatorio_Branco)(Gravar).Nome_Campo
    End Function

    <Fact>
    Public Sub Cadastros_Recusam_O_Primeiro_Campo_Em_Branco_Antes_De_Gravar()
        Dim Recusados As New List(Of String)
        Dim Sql = Consultas_Traduzidas_Testes.Comandos(Sub()
                                                           Dim Cliente As New Classe_Cli_For
                                                           Cliente.Nova_Linha()
                                                           Cliente.Linha.Nome = "Ana"
                                                           Recusados.Add(Recusa(Sub() Cliente.Gravar_Linha()))
                                                           ' The settings' required fields: a person's CPF.
                                                           Cliente.Linha.Codigo = "10"
                                                           Cliente.Configuracao.OBRIGATORIO_CPF = True
                                                           Recusados.Add(Recusa(Sub() Cliente.Gravar_Linha()))

                                                           Dim Conta As New Classe_Plano_Contas2
                                                           Conta.Nova_Linha()
                                                           Conta.Linha.Codigo = "1"
                                                           Conta.Linha.Nome = "Vendas"
                                                           Recusados.Add(Recusa(Sub() Conta.Gravar_Linha()))

                                                           Dim Classe As New Classe_Classe_Imposto
                                                           Classe.Nova_Linha()
                                                           Classe.Linha.Codigo = "1"
                                                           Recusados.Add(Recusa(Sub() Classe.Gravar_Linha()))

                                                           Dim Tipos As New Classe_Configuracoes_Gerais_Ordem_Servico_Tipos
                                                           Tipos.Nova_Linha()
                                                           Recusados.Add(Recusa(Sub() Tipos.Gravar_Linha()))
                                                       End Sub)
        Assert.Equal({"Código", "CPF", "Plano de Contas Nível 1", "Nome", "Nome"}, Recusados)
        Assert.DoesNotContain(Sql, Function(C) C.StartsWith("INSERT") OrElse C.StartsWith("UPDATE"))
    End Sub

End Class
