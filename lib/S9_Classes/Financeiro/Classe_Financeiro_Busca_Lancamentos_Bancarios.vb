Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The search of bank entries that a receipt may take in (the unidentified deposits: money that came into a bank
''' account from nobody known yet): by bank account, period of the entry, value (equal to, at least or at most) and
''' document number. Valor_A_Identificar shows what of Valor_Maximo, what is still missing of the receipt, the
''' entries chosen (Lista_Selecionada) leave open; Confirmou hands them over.
''' </summary>
Public Class Classe_Financeiro_Busca_Lancamentos_Bancarios
    Inherits JaltaRio_Classe_Dados.BindableBase

    ''' <summary>How Valor compares (the combo's order).</summary>
    Public Enum Opcoes_Valor
        Igual = 0
        Maior_Ou_Igual = 1
        Menor_Ou_Igual = 2
    End Enum

    Public Event Pesquisa_Concluida(Parcelas As ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos))

    Public ReadOnly Property Detalhe_Conta As New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>Only the entries nobody was identified for (True, as the receipt screen opens it).</summary>
    Public Property Apenas_Nao_Identificados As Boolean = True
    Public Property Data_Inicio As Date?
    Public Property Data_Fim As Date?
    Public Property Valor_Opcao As Opcoes_Valor = Opcoes_Valor.Igual
    Public Property Valor As Decimal
    Public Property Numero_Documento As String
    ''' <summary>True while a filter menu of the screen is open.</summary>
    Public Property Menu_Aberto As Boolean
    ''' <summary>What is still missing of the receipt: the most the chosen entries may add up to (0: no limit).</summary>
    Public Property Valor_Maximo As Decimal

    Private _Lista As New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
    Public ReadOnly Property Lista As ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
        Get
            Return _Lista
        End Get
    End Property

    Private _Lista_Selecionada As New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
    Public ReadOnly Property Lista_Selecionada As ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
        Get
            Return _Lista_Selecionada
        End Get
    End Property

    Public ReadOnly Property Quantidade_Encontrados As Integer
        Get
            Return Lista.Count
        End Get
    End Property

    Public ReadOnly Property Valor_Encontrados As Decimal
        Get
            Return Lista.Sum(Function(L) L.Valor)
        End Get
    End Property

    Public ReadOnly Property Quantidade_Selecionados As Integer
        Get
            Return Lista_Selecionada.Count
        End Get
    End Property

    Public ReadOnly Property Valor_Selecionados As Decimal
        Get
            Return Lista_Selecionada.Sum(Function(L) L.Valor)
        End Get
    End Property

    ''' <summary>What is left to identify once the chosen entries are taken in.</summary>
    Public ReadOnly Property Valor_A_Identificar As Decimal
        Get
            Return Math.Max(0D, Valor_Maximo - Valor_Selecionados)
        End Get
    End Property

    ''' <summary>Raises Campo_Obrigatorio_Branco / Campo_Incorreto for the period or value filled in wrong.</summary>
    Public Sub Validar_Filtros()
        If Data_Inicio.HasValue OrElse Data_Fim.HasValue Then
            If Not Data_Inicio.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
            If Not Data_Fim.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
            If Data_Fim.Value.Date < Data_Inicio.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final é anterior à inicial.")
        End If
        If Valor < 0 Then Throw New Campo_Incorreto("Valor", "O valor não pode ser negativo.")
    End Sub

    ''' <summary>
    ''' Reads into Lista the money that came into the bank accounts (credit entries) by the filters, oldest first,
    ''' with the name of their account, and raises Pesquisa_Concluida. Validar: check the filters first.
    ''' </summary>
    Public Sub Pesquisar_Parcelas(Validar As Boolean)
        If Validar Then Validar_Filtros()
        Dim Resultado As List(Of View_Financeiro_Contas_Bancarias_Lancamentos)
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Consulta = Filtrar(Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)())
            Dim Contas = Contexto.Set(Of Contas_Bancarias)()
            Resultado = (From L In Consulta
                         Group Join C In Contas On C.Ordem Equals L.Ordem_Conta_Bancaria Into Grupo = Group
                         From C In Grupo.DefaultIfEmpty()
                         Select L, Codigo = C.Codigo, Nome = C.Nome).ToList().
                         Select(Function(R) Nova_Linha(R.L, R.Codigo, R.Nome)).ToList()
        End Using
        _Lista = New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)(Resultado)
        _Lista_Selecionada = New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
        Avisar_Valores()
        RaiseEvent Pesquisa_Concluida(Lista)
    End Sub

    ''' <summary>The credit entries of Lancamentos that pass the filters, oldest first.</summary>
    Public Function Filtrar(Lancamentos As IQueryable(Of Financeiro_Contas_Bancarias_Lancamentos)) As IQueryable(Of Financeiro_Contas_Bancarias_Lancamentos)
        Dim Credito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Credito)
        Dim Consulta = Lancamentos.Where(Function(L) L.Credito_Debito = Credito)
        If Apenas_Nao_Identificados Then Consulta = Consulta.Where(Function(L) L.Ordem_Cli_For = 0)
        Dim Conta = If(Detalhe_Conta.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Conta.Valor_Salvar), 0, CInt(Detalhe_Conta.Valor_Salvar))
        If Conta <> 0 Then Consulta = Consulta.Where(Function(L) L.Ordem_Conta_Bancaria = Conta)
        If Data_Inicio.HasValue AndAlso Data_Fim.HasValue Then
            Dim De = Data_Inicio.Value.Date, Ate = Data_Fim.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(L) L.Data_Emissao >= De AndAlso L.Data_Emissao < Ate)
        End If
        If Valor > 0 Then
            Dim V = Valor
            Select Case Valor_Opcao
                Case Opcoes_Valor.Maior_Ou_Igual : Consulta = Consulta.Where(Function(L) L.Valor >= V)
                Case Opcoes_Valor.Menor_Ou_Igual : Consulta = Consulta.Where(Function(L) L.Valor <= V)
                Case Else : Consulta = Consulta.Where(Function(L) L.Valor = V)
            End Select
        End If
        If Not String.IsNullOrWhiteSpace(Numero_Documento) Then
            Dim Numero = Numero_Documento.Trim()
            Consulta = Consulta.Where(Function(L) L.Numero_Documento = Numero)
        End If
        Return Consulta.OrderBy(Function(L) L.Data_Emissao).ThenBy(Function(L) L.Ordem)
    End Function

    Private Shared Function Nova_Linha(L As Financeiro_Contas_Bancarias_Lancamentos, Codigo As String, Nome As String) As View_Financeiro_Contas_Bancarias_Lancamentos
        Return New View_Financeiro_Contas_Bancarias_Lancamentos With {
            .Ordem = L.Ordem, .Ordem_Conta_Bancaria = L.Ordem_Conta_Bancaria, .Codigo_Conta_Bancaria = Codigo,
            .Nome_Conta_Bancaria = Nome, .Ordem_Filial = L.Ordem_Filial, .Ordem_Cli_For = L.Ordem_Cli_For,
            .Data_Emissao = L.Data_Emissao, .Data_Gravacao = L.Data_Gravacao, .Numero_Documento = L.Numero_Documento,
            .Tipo_Documento = L.Tipo_Documento, .Descricao = L.Descricao, .Valor = L.Valor,
            .Credito_Debito = L.Credito_Debito, .Consolidado = L.Consolidado, .Tela_Origem = L.Tela_Origem}
    End Function

    ''' <summary>Takes the entries chosen on the screen.</summary>
    Public Sub Atualizar_Valor_Selecionado(Selecionados As ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos))
        _Lista_Selecionada = If(Selecionados, New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos))
        Avisar_Valores()
    End Sub

    ''' <summary>The entries chosen, handed to the receipt.</summary>
    Public Function Confirmou() As ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
        Return New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)(Lista_Selecionada)
    End Function

    ''' <summary>Leaving without taking anything: the choice is dropped.</summary>
    Public Sub Cancelou()
        _Lista_Selecionada = New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
        Avisar_Valores()
    End Sub

    Private Sub Avisar_Valores()
        Envia_Propriedade_Alterada("Lista")
        Envia_Propriedade_Alterada("Lista_Selecionada")
        Envia_Propriedade_Alterada("Quantidade_Encontrados")
        Envia_Propriedade_Alterada("Valor_Encontrados")
        Envia_Propriedade_Alterada("Quantidade_Selecionados")
        Envia_Propriedade_Alterada("Valor_Selecionados")
        Envia_Propriedade_Alterada("Valor_A_Identificar")
    End Sub

End Class
