Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Permissao
Imports Xunit

Public Class Saldo_Caixa_Relatorio_Testes

    <Fact>
    Public Sub Quadro_De_Avisos_Lista_E_Conta_Os_Saldos_Dos_Caixas_Na_Versao_Corporate()
        Dim Corporate = Ambiente.Seguranca.Habilita_Corporate
        Dim Servidor As New Dictionary(Of String, IEnumerable) From {
            {"Caixas", {New Caixas With {.Ordem = 7, .Codigo = "1", .Nome = "Frente"}}},
            {"Financeiro_Formas_Recebimento_Pagamento_v2", {New Financeiro_Formas_Recebimento_Pagamento_v2 With {
                .Ordem_Caixa = 7, .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Enumerador.Financeiro.Pagar_Receber.Receber), .Dinheiro_Valor = 50D}}}}
        Try
            For Each Versao_Corporate In {False, True}
                Dim Quadro As Classe_Quadro_Avisos = Nothing
                Ambiente.Seguranca.Habilita_Corporate = Versao_Corporate
                Consultas_Traduzidas_Testes.Servidor(Sub()
                                                         Quadro = New Classe_Quadro_Avisos
                                                         Quadro.Pesquisar_Contagens_Financeiro().Wait()
                                                     End Sub, Servidor)
                If Versao_Corporate Then
                    Dim Caixa = Assert.Single(Quadro.Controlador_Saldo_Caixa_Relatorio.Linhas)
                    Assert.Equal({"Frente", "50"}, {Caixa.Nome, Caixa.Dinheiro.ToString("0")})
                    Assert.Equal(1, Quadro.Total_Financeiro)
                Else
                    Assert.Empty(Quadro.Controlador_Saldo_Caixa_Relatorio.Linhas)
                    Assert.Equal(0, Quadro.Total_Financeiro)
                End If
            Next
        Finally
            Ambiente.Seguranca.Habilita_Corporate = Corporate
        End Try
    End Sub

    <Fact>
    Public Sub Saldo_Dos_Caixas_E_Recusado_Fora_Da_Versao_Corporate()
        Dim Corporate = Ambiente.Seguranca.Habilita_Corporate
        Try
            Ambiente.Seguranca.Habilita_Corporate = False
            Assert.Throws(Of Relatorio_Exclusivo_Corporate)(Sub() Call New Classe_Saldo_Caixa_Relatorio().Pesquisar_Saldo_Caixas())
        Finally
            Ambiente.Seguranca.Habilita_Corporate = Corporate
        End Try
    End Sub

End Class
