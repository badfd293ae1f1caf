Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Correcao_Conta_Testes

    <Fact>
    Public Sub So_Conta_Gravada_E_Nao_Cancelada_Pode_Ser_Corrigida()
        Dim Controlador As New Classe_Financeiro_Contas_Lancamento_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber)
        Controlador.Linha = New Financeiro_Contas With {.Ordem = 0, .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)}
        Assert.Equal("Conta", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar_Permissao_Para_Corrigir()).Nome_Campo)

        Controlador.Linha.Ordem = 7
        Controlador.Validar_Permissao_Para_Corrigir()

        Controlador.Linha.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Cancelada)
        Assert.Equal("Situação", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Validar_Permissao_Para_Corrigir()).Nome_Campo)
    End Sub

End Class
