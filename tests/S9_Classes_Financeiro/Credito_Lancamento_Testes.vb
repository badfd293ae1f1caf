Imports System.Data.SqlClient
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Credito_Lancamento_Testes

    <Fact>
    Public Sub Retirada_Quita_Os_Creditos_Mais_Antigos_E_Nao_Passa_Do_Saldo()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Antigo As New Financeiro_Contas With {.Ordem = 1, .Valor_Total = 50D, .Valor_Pago = 10D, .Situacao = Aberto}
        Dim Novo As New Financeiro_Contas With {.Ordem = 2, .Valor_Total = 100D, .Situacao = Aberto}
        Dim Abertas As New List(Of Financeiro_Contas) From {Antigo, Novo}

        Assert.Equal("Valor", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Financeiro_Credito_Lancamento.Retirar_Credito(Abertas, 150D, Date.Today)).Nome_Campo)

        Dim Primeira = Classe_Financeiro_Credito_Lancamento.Retirar_Credito(Abertas, 60D, New Date(2026, 6, 1))
        Assert.Same(Antigo, Primeira)
        Assert.Equal(50D, Antigo.Valor_Pago)
        Assert.Equal(Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada), Antigo.Situacao)
        Assert.Equal(20D, Novo.Valor_Pago)
        Assert.Equal(Aberto, Novo.Situacao)
    End Sub

    ''' <summary>The entries read and written through a context over a server that is never reached.</summary>
    Private Class Credito_Sem_Servidor
        Inherits Classe_Financeiro_Credito_Lancamento
        Protected Overrides Function Criar_Contexto() As S9DbContext
            Return S9DbContext.Conectar(New SqlConnection(Sem_Servidor.Conexao), "")
        End Function
    End Class

    <Fact>
    Public Sub Lancamento_Novo_E_Da_Conta_Fixa_De_Credito_De_Clientes_E_Fornecedores()
        Versao_Fixa.Registrar()
        Dim Credito As New Credito_Sem_Servidor
        Credito.Detalhe_Plano_Contas3.Desabilita_Buscas = True
        Credito.Nova_Linha()
        Assert.Equal(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Plano_Contas3_Fixos.Credito_Cli_For), Credito.Detalhe_Plano_Contas3.Valor_Chave)
        Assert.Equal(Date.Today, Credito.Linha.Data.Value)
        Credito.Nova_Linha()
        Assert.Equal(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Plano_Contas3_Fixos.Credito_Cli_For), Credito.Detalhe_Plano_Contas3.Valor_Chave)
    End Sub

    ''' <summary>The account chosen before the entry is started (the points converted into credit) stays the entry's.</summary>
    <Fact>
    Public Sub Lancamento_Novo_Guarda_A_Conta_Escolhida_Antes()
        Versao_Fixa.Registrar()
        Dim Credito As New Credito_Sem_Servidor
        Credito.Detalhe_Plano_Contas3.Desabilita_Buscas = True
        Credito.Detalhe_Plano_Contas3.Valor_Chave = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Plano_Contas3_Fixos.Credito_de_Clientes_com_Empresa)
        Credito.Nova_Linha()
        Assert.Equal(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Plano_Contas3_Fixos.Credito_de_Clientes_com_Empresa), Credito.Detalhe_Plano_Contas3.Valor_Chave)
    End Sub

End Class
