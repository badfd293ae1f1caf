Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The search of bank entries (View_Financeiro_Contas_Bancarias_Lancamentos, with their account's code and name) by the filters of Filtro: bank account,
''' value (equal to, at least or at most), issue and writing periods, document number and kind, description,
''' matched with the statement or not, and money coming in, going out or both (Tipo_Acao). Valida_Pesquisa
''' refuses a filter ticked without its value; the search lists the newest entries first.
''' </summary>
Public Class Classe_Financeiro_Contas_Bancarias_Lancamentos_V2
    Inherits S9Classe_Dados(Of Financeiro_Contas_Bancarias_Lancamentos)

    ''' <summary>What Filtro.Tipo_Acao selects.</summary>
    Public Enum Acoes
        Todas = 0
        Adicoes = 1
        Retiradas = 2
    End Enum

    ''' <summary>How Filtro.Valor compares.</summary>
    Public Enum Comparacoes_Valor
        Igual = 0
        Maior_Ou_Igual = 1
        Menor_Ou_Igual = 2
    End Enum

    ''' <summary>The filters of the search; each one counts only when its Usar_ flag is on.</summary>
    Public Class Filtros_Lancamentos
        Inherits JaltaRio_Classe_Dados.BindableBase

        Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
        Public Property Tipo_Acao As Integer
        Public Property Usar_Valor As Boolean
        Public Property Comparacao_Valor As Comparacoes_Valor
        Public Property Valor As Decimal
        Public Property Usar_Data_Emissao As Boolean
        Public Property Data_Emissao_Inicial As Date?
        Public Property Data_Emissao_Final As Date?
        Public Property Usar_Data_Gravacao As Boolean
        Public Property Data_Gravacao_Inicial As Date?
        Public Property Data_Gravacao_Final As Date?
        Public Property Usar_Numero_Documento As Boolean
        Public Property Numero_Documento As String
        Public Property Usar_Tipo_Documento As Boolean
        Public Property Tipo_Documento As String
        Public Property Usar_Descricao As Boolean
        Public Property Descricao As String
        Public Property Usar_Consolidacao As Boolean
        ''' <summary>With Usar_Consolidacao: True lists the entries matched with the statement, False the others.</summary>
        Public Property Consolidado As Boolean
    End Class

    Public Property Filtro As New Filtros_Lancamentos

    ''' <summary>Lists only the entries of no customer yet (the identification's search).</summary>
    Public Property Apenas_Nao_Identificados As Boolean

    ''' <summary>The bank account of an entry being written (the cash register movement's deposit).</summary>
    Public ReadOnly Property Detalhe_Conta As New Detalhes_Sub_Tabela(Of Contas_Bancarias, Financeiro_Contas_Bancarias_Lancamentos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Raises Campo_Obrigatorio_Branco / Campo_Incorreto with the name of the first filter ticked but not filled, or wrong.</summary>
    Public Sub Valida_Pesquisa()
        With Filtro
            If .Tipo_Acao < Acoes.Todas OrElse .Tipo_Acao > Acoes.Retiradas Then Throw New Campo_Obrigatorio_Branco("Ação")
            If .Usar_Valor Then
                If Not [Enum].IsDefined(GetType(Comparacoes_Valor), .Comparacao_Valor) Then Throw New Campo_Obrigatorio_Branco("Valor Combo")
                If .Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
            End If
            If .Usar_Data_Emissao Then Validar_Periodo(.Data_Emissao_Inicial, .Data_Emissao_Final, "Data Emissão")
            If .Usar_Data_Gravacao Then Validar_Periodo(.Data_Gravacao_Inicial, .Data_Gravacao_Final, "Data Gravação")
            If .Usar_Numero_Documento AndAlso String.IsNullOrWhiteSpace(.Numero_Documento) Then Throw New Campo_Obrigatorio_Branco("Número Doc.")
            If .Usar_Tipo_Documento AndAlso String.IsNullOrWhiteSpace(.Tipo_Documento) Then Throw New Campo_Obrigatorio_Branco("Tipo de Doc.")
            If .Usar_Descricao AndAlso String.IsNullOrWhiteSpace(.Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição")
        End With
    End Sub

    Private Shared Sub Validar_Periodo(Inicio As Date?, Fim As Date?, Campo As String)
        If Not Inicio.HasValue Then Throw New Campo_Obrigatorio_Branco(Campo)
        If Not Fim.HasValue Then Throw New Campo_Obrigatorio_Branco(Campo & " Final")
        If Fim.Value.Date < Inicio.Value.Date Then Throw New Campo_Incorreto(Campo & " Final", "A data final é anterior à inicial.")
    End Sub

    ''' <summary>Puts the filters back as the screen opens them (money coming in, nothing else ticked).</summary>
    Public Sub Limpar_Filtro_Busca()
        Filtro = New Filtros_Lancamentos With {.Tipo_Acao = Acoes.Adicoes}
        Envia_Propriedade_Alterada("Filtro")
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Lancamentos As IQueryable(Of View_Financeiro_Contas_Bancarias_Lancamentos) = Contexto_Pesquisa.Set(Of View_Financeiro_Contas_Bancarias_Lancamentos)()
        If Apenas_Nao_Identificados Then Lancamentos = Lancamentos.Where(Function(L) L.Ordem_Cli_For = 0)
        Return Filtrar(Lancamentos, Filtro)
    End Function

    ''' <summary>The entries of Lancamentos that pass the filters, newest first.</summary>
    Public Shared Function Filtrar(Lancamentos As IQueryable(Of View_Financeiro_Contas_Bancarias_Lancamentos), Filtro As Filtros_Lancamentos) As IQueryable(Of View_Financeiro_Contas_Bancarias_Lancamentos)
        Dim Consulta = Lancamentos
        With Filtro
            Dim Conta = If(.Detalhe_Conta_Bancaria.Valor_Salvar Is Nothing OrElse Not IsNumeric(.Detalhe_Conta_Bancaria.Valor_Salvar), 0, CInt(.Detalhe_Conta_Bancaria.Valor_Salvar))
            If Conta <> 0 Then Consulta = Consulta.Where(Function(L) L.Ordem_Conta_Bancaria = Conta)
            Dim Credito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Credito)
            Dim Debito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Debito)
            If .Tipo_Acao = Acoes.Adicoes Then Consulta = Consulta.Where(Function(L) L.Credito_Debito = Credito)
            If .Tipo_Acao = Acoes.Retiradas Then Consulta = Consulta.Where(Function(L) L.Credito_Debito = Debito)
            If .Usar_Valor Then
                Dim Valor = .Valor
                Select Case .Comparacao_Valor
                    Case Comparacoes_Valor.Maior_Ou_Igual : Consulta = Consulta.Where(Function(L) L.Valor >= Valor)
                    Case Comparacoes_Valor.Menor_Ou_Igual : Consulta = Consulta.Where(Function(L) L.Valor <= Valor)
                    Case Else : Consulta = Consulta.Where(Function(L) L.Valor = Valor)
                End Select
            End If
            If .Usar_Data_Emissao Then
                Dim De = .Data_Emissao_Inicial.Value.Date, Ate = .Data_Emissao_Final.Value.Date.AddDays(1)
                Consulta = Consulta.Where(Function(L) L.Data_Emissao >= De AndAlso L.Data_Emissao < Ate)
            End If
            If .Usar_Data_Gravacao Then
                Dim De = .Data_Gravacao_Inicial.Value.Date, Ate = .Data_Gravacao_Final.Value.Date.AddDays(1)
                Consulta = Consulta.Where(Function(L) L.Data_Gravacao >= De AndAlso L.Data_Gravacao < Ate)
            End If
            If .Usar_Numero_Documento Then
                Dim Numero = .Numero_Documento.Trim()
                Consulta = Consulta.Where(Function(L) L.Numero_Documento = Numero)
            End If
            If .Usar_Tipo_Documento Then
                Dim Tipo = .Tipo_Documento.Trim()
                Consulta = Consulta.Where(Function(L) L.Tipo_Documento = Tipo)
            End If
            If .Usar_Descricao Then
                Dim Texto = .Descricao.Trim()
                Consulta = Consulta.Where(Function(L) L.Descricao.Contains(Texto))
            End If
            If .Usar_Consolidacao Then
                Dim Consolidado = .Consolidado
                Consulta = Consulta.Where(Function(L) L.Consolidado = Consolidado)
            End If
        End With
        Return Consulta.OrderByDescending(Function(L) L.Data_Emissao).ThenByDescending(Function(L) L.Ordem)
    End Function

End Class
