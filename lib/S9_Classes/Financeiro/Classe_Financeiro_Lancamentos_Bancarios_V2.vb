Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The writing of a bank entry (Financeiro_Contas_Bancarias_Lancamentos) made from another screen (Tela_Origem: the
''' bank reconciliation posts the statement lines not yet recorded). Acao tells whether the entry puts money in or takes
''' it out; Sem_Sinal: the sign of the value tells (below zero: out).
''' </summary>
Public Class Classe_Financeiro_Lancamentos_Bancarios_V2
    Inherits S9Classe_Dados(Of Financeiro_Contas_Bancarias_Lancamentos)

    Private ReadOnly _Tela_Origem As Tela_De_Origem

    Public Sub New(Tela_Origem As Tela_De_Origem)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        _Tela_Origem = Tela_Origem
    End Sub

    Public Property Acao As Credito_Debito = Credito_Debito.Sem_Sinal

    ''' <summary>
    ''' Writes Linha as a new entry: its bank account is required and its value cannot be zero; it keeps the screen it
    ''' came from and whether money came in or went out (its value kept without sign). With Gera_Conta_Nao_Identificada,
    ''' money coming in also makes an open account to receive of the value, with no customer, in the entry's branch.
    ''' </summary>
    Public Sub Gravar_Linha_Como_Nova()
        If Linha Is Nothing Then Throw New Campo_Obrigatorio_Branco("Lançamento")
        If Linha.Ordem_Conta_Bancaria = 0 Then Throw New Campo_Obrigatorio_Branco("Conta Bancária")
        If Linha.Valor = 0 Then Throw New Campo_Obrigatorio_Branco("Valor")

        Dim Sai = If(Acao = Credito_Debito.Sem_Sinal, Linha.Valor < 0, Acao = Credito_Debito.Debito OrElse Acao = Credito_Debito.Sair_Caixa)
        Linha.Valor = Math.Abs(Linha.Valor)
        Linha.Credito_Debito = Classe_Financeiro_Contas_Filtros_v2.Codigo(If(Sai, Credito_Debito.Debito, Credito_Debito.Credito))
        Linha.Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(_Tela_Origem)
        If Not Linha.Data_Gravacao.HasValue Then Linha.Data_Gravacao = Date.Today

        If Linha.Gera_Conta_Nao_Identificada AndAlso Not Sai Then
            Dim Data = If(Linha.Data_Emissao, Date.Today)
            Contexto_Linha.Set(Of Financeiro_Contas)().Add(New Financeiro_Contas With {
                .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber),
                .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto),
                .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(_Tela_Origem),
                .Ordem_Filial = Linha.Ordem_Filial, .Ordem_Conta_Bancaria = Linha.Ordem_Conta_Bancaria,
                .Data_Emissao = Data, .Data_Vencimento = Data, .Descricao = Linha.Descricao,
                .Valor_Base = Linha.Valor, .Valor_Total = Linha.Valor})
        End If
        Gravar_Linha()
    End Sub

End Class
