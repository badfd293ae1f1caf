Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The return of cheques and titles chosen on the accounts maintenance list (Lista_Cheques): what the return form
''' asks (the cash register, the date, the level 3 account, the description, the interest and the bank's charges in
''' money) and its checks, with the cheques whose deposit is not consolidated yet (Verifica_Consolidado). Tipo_Acao is
''' the group of accounts worked on.
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Devolucoes_v2
    Inherits Classe_Financeiro_Contas_Manutencao_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>The accounts being returned (the selection taken when the return form opened).</summary>
    Public Property Lista_Cheques As New List(Of IFinanceiro_Contas)
    ''' <summary>The value of the accounts returned.</summary>
    Public Property Valor_Total As Decimal
    ''' <summary>The interest charged on the return, in money.</summary>
    Public Property Valor_Juros_Reais As Decimal
    Public Property Tipo_Acao As Tipos_De_Conta_Grupo

    Private _Permissoes As Permissoes_Devolucao_Faturas

    ''' <summary>How the employee logged in may pay the bank back (read on first use).</summary>
    Public ReadOnly Property Permissoes As Permissoes_Devolucao_Faturas
        Get
            If _Permissoes Is Nothing Then
                _Permissoes = New Permissoes_Devolucao_Faturas(If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
            End If
            Return _Permissoes
        End Get
    End Property

    ''' <summary>
    ''' In the Corporate version the accounts are returned to one bank at a time: the search must have been made by
    ''' the custody/discount supplier (Fornecedor).
    ''' </summary>
    Public Sub Validar_Corporate()
        If Ambiente.Sistema.Instancia IsNot Nothing AndAlso Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Corporate AndAlso
           Ordem(Pesquisa_Filtro.Detalhe_Fornecedor_Custodia) = 0 Then
            Throw New Campo_Obrigatorio_Branco("Fornecedor")
        End If
    End Sub

    ''' <summary>Clears the return being typed: the fields of the form, the interest and charges, the date back to today.</summary>
    Public Overridable Sub Limpar_Campos()
        For Each Detalhe As Detalhes_Sub_Tabela In {Detalhe_Cli_For, Detalhe_Caixa, Detalhe_Conta_Bancaria, Detalhe_Plano_Contas3}
            Detalhe.Inicializar()
        Next
        Descricao_Historico = Nothing
        Valor_Juros_Reais = 0
        Valor_Taxa_Reais = 0
        Data_Quitacao = Date.Today
    End Sub

    Protected Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>
    ''' Raises the exception of the first thing the return form lacks (its field names as the form knows them): the
    ''' description, the cash register, the date of the return, the level 3 account; interest and charges not below zero.
    ''' </summary>
    Public Overridable Sub Valida_Dados_Devolucao()
        If String.IsNullOrWhiteSpace(Descricao_Historico) Then Throw New Campo_Obrigatorio_Branco("Descrição")
        If Ordem(Detalhe_Caixa) = 0 Then Throw New Campo_Obrigatorio_Branco("Caixa")
        If Data_Quitacao Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data da Devolução")
        If Ordem(Detalhe_Plano_Contas3) = 0 Then Throw New Campo_Obrigatorio_Branco("Plano de Contas 3")
        If Valor_Juros_Reais < 0 OrElse Valor_Taxa_Reais < 0 Then Throw New Campo_Incorreto("Valor", "Juros e tarifas não podem ser negativos.")
    End Sub

    ''' <summary>
    ''' The text of the cheques of Cheques whose deposit (their bank entry) is not consolidated yet, one a line;
    ''' empty when all of them may be returned.
    ''' </summary>
    Public Function Verifica_Consolidado(Cheques As IEnumerable(Of IFinanceiro_Contas)) As String
        Dim Ordens = Cheques.Select(Function(C) C.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
            Dim Lancamentos = Contas.Select(Function(C) C.Ordem_Lancamento_Bancario).ToList()
            Dim Consolidados = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().
                Where(Function(L) Lancamentos.Contains(L.Ordem) AndAlso L.Consolidado).Select(Function(L) L.Ordem).ToList()
            Return String.Join(vbCrLf, Contas.Where(Function(C) Not Consolidados.Contains(C.Ordem_Lancamento_Bancario)).
                Select(Function(C) "O depósito do cheque " & C.Cheque_Numero & " (conta " & C.Ordem & ") ainda não foi consolidado."))
        End Using
    End Function

End Class
