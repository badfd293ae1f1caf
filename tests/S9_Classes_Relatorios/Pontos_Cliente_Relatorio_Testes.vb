Imports S9_Ambiente
Imports S9_Classes.Relatorios_Fidelidade.ViewModel
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Pontos_Cliente_Relatorio_Testes

    <Fact>
    Public Sub Relatorio_Pede_Versao_Corporate_Filial_E_Periodo()
        Dim Corporate = Ambiente.Seguranca.Habilita_Corporate
        Try
            Dim VM As New Relatorio_Pontos_ClienteViewModel
            Dim Erro As Exception = Nothing
            AddHandler VM.Ocorreu_Erro, Sub(ex) Erro = ex
            Dim Pesquisar = Function()
                                Erro = Nothing
                                VM.Pesquisar().Wait()
                                Return Erro
                            End Function

            Ambiente.Seguranca.Habilita_Corporate = False
            Assert.IsType(Of Campo_Corporate)(Pesquisar())

            Ambiente.Seguranca.Habilita_Corporate = True
            Assert.Equal("Filial", DirectCast(Pesquisar(), Campo_Obrigatorio_Branco).Nome_Campo)
            VM.Detalhe_Filial.Chave_Primaria = 1
            Assert.Equal("Data Inicial", DirectCast(Pesquisar(), Campo_Obrigatorio_Branco).Nome_Campo)
            VM.Data_Inicial = #3/10/2026#
            VM.Data_Final = #3/1/2026#
            Assert.Equal("Data Final", DirectCast(Pesquisar(), Campo_Incorreto).Nome_Campo)
        Finally
            Ambiente.Seguranca.Habilita_Corporate = Corporate
        End Try
    End Sub

End Class
