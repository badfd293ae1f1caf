Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Emails_Enviados_Testes

    <Fact>
    Public Sub Apagar_Por_Funcionario_Pede_O_Funcionario()
        Dim Emails As New Classe_Emails_Enviados
        Emails.Controlador_Filtro.Apagar_Por_Funcionario = True

        Assert.Equal("Funcionário", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Emails.Valida_Dados_Apagar_Criterios()).Nome_Campo)
    End Sub

    ''' <summary>Two sent e-mails are listed where the maintenance screen's grid reads them, and the one chosen is deleted.</summary>
    <Fact>
    Public Sub Emails_Enviados_Sao_Listados_E_O_Escolhido_Apagado()
        Dim Enviados = {New S9_Classe_Dados.View_Emails_Enviados With {.Ordem = 7, .Assunto = "Orçamento"}, New S9_Classe_Dados.View_Emails_Enviados With {.Ordem = 8, .Assunto = "Boleto"}}
        Dim Emails As Classe_Emails_Enviados = Nothing
        Dim Listados As IList = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Emails = New Classe_Emails_Enviados
                Emails.Pesquisar(False)
                Listados = CType(Campos_Ligados_Testes.Ler(Emails, Campos_Ligados_Testes.Caminho("Tela_Email_Manutencao", "DataGrid_Emails", "ItemsSource")), IList)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"View_Emails_Enviados", Enviados}})
        Assert.Equal(2, Listados.Count)

        Dim Escolhido = Listados.Cast(Of S9_Classe_Dados.View_Emails_Enviados)().Single(Function(E) E.Ordem = 7)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub() Emails.Apaga_Selecionados({Escolhido}),
                                                            New Dictionary(Of String, IEnumerable) From {{"View_Emails_Enviados", {Escolhido}}})
        Assert.Contains(Servidor.Comandos, Function(C) C.Contains("WHERE [Extent1].[Ordem] IN (7)"))
        Dim Apagado = Assert.Single(Enumerable.Range(0, Servidor.Comandos.Count), Function(I) Servidor.Comandos(I).StartsWith("DELETE [dbo].[View_Emails_Enviados]"))
        Assert.Equal(7, CInt(Servidor.Valores(Apagado)("@0")))
    End Sub

End Class
