Imports S9_Ambiente
Imports S9_Classes
Imports S9_Excecao.Excecoes.Permissao
Imports Xunit

Public Class Saldo_Caixa_Relatorio_Testes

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
