Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The payable or receivable accounts (table Financeiro_Contas) of a finance screen: the accounts of a movement's
''' financial order (Pesquisar_Por_Ordem_Pai), an account with the ones related to it (Pesquisar_Por_Ordem_Conta),
''' the searches by filters (Pesquisa_Filtro) or by a cheque's CMC-7 line, and the code fields of an account being
''' edited (Detalhe_*). Tipo_RecPag tells payables from receivables; Tela_Origem is the screen it serves.
''' </summary>
Public Class Classe_Financeiro_Contas_v2
    Inherits S9Classe_Dados(Of Financeiro_Contas)
    Implements IControlador_Financeiro_Busca

    Private ReadOnly _Tipo_RecPag As Pagar_Receber
    Private ReadOnly _Tela_Origem As Tela_De_Origem
    Private ReadOnly _Acoes_Concluida As New List(Of Action)
    Private ReadOnly _Acoes_Cancelada As New List(Of Action)

    Private Shared ReadOnly Property Conexao_Atual As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Pesquisa_Filtro As New Classe_Financeiro_Contas_Filtros_v2 Implements IControlador_Financeiro_Busca.Pesquisa_Filtro
    Public Property Tipo_Pesquisa As Tipos_Pesquisa_Financeiro = Tipos_Pesquisa_Financeiro.Por_Filtros Implements IControlador_Financeiro_Busca.Tipo_Pesquisa
    ''' <summary>True while the cheque list reads cheques by their CMC-7 line (Codigo_Digitavel).</summary>
    Public Property Leitura_Cheque As Boolean
    ''' <summary>The CMC-7 line or the account number typed for Pesquisa_Por_Codigo_Interno_De_Barras.</summary>
    Public Property Codigo_Digitavel As String
    ''' <summary>The e-mail of the customer of the accounts listed, read by the screen that sends them.</summary>
    Public Property Cliente_Email_Busca As String = ""

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Financeiro_Contas)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas, Financeiro_Contas)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For, Financeiro_Contas)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios, Financeiro_Contas)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor2 As New Detalhes_Sub_Tabela(Of Funcionarios, Financeiro_Contas)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Centro_De_Custo As New Detalhes_Sub_Tabela(Of Centro_Custo, Financeiro_Contas)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias, Financeiro_Contas)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano_Contas3 As New Detalhes_Sub_Tabela(Of Plano_Contas3, Financeiro_Contas)(Conexao_Atual, "Codigo", "Nome", "Ordem")

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Conexao_Atual, Ambiente.Banco_Dados.Caminho_ArqID)
        _Tipo_RecPag = Tipo_RecPag
        _Tela_Origem = Tela_Origem
        Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes = New Classe_Financeiro_Contas_Filtros_Configuracoes_v2(Tela_Origem.ToString() & "_" & Tipo_RecPag.ToString())
        AddHandler Pesquisa_Concluida, AddressOf Avisar_Fim_Pesquisa
    End Sub

    Public ReadOnly Property Tipo_RecPag As Pagar_Receber Implements IControlador_Financeiro_Busca.Tipo_RecPag
        Get
            Return _Tipo_RecPag
        End Get
    End Property

    Public ReadOnly Property Tela_Origem As Tela_De_Origem Implements IControlador_Financeiro_Busca.Tela_Origem
        Get
            Return _Tela_Origem
        End Get
    End Property

    ''' <summary>The code of Tipo_RecPag as Financeiro_Contas.Pagar_Receber stores it.</summary>
    Public ReadOnly Property Codigo_Pagar_Receber As String
        Get
            Return Classe_Financeiro_Contas_Filtros_v2.Codigo(_Tipo_RecPag)
        End Get
    End Property

    Public Overrides Property Linha As Financeiro_Contas
        Get
            Return MyBase.Linha
        End Get
        Set(value As Financeiro_Contas)
            MyBase.Linha = value
            If value Is Nothing Then Exit Property
            Detalhe_Filial.Valor_Salvar = value.Ordem_Filial
            Detalhe_Caixa.Valor_Salvar = value.Ordem_Caixa
            Detalhe_Cli_For.Valor_Salvar = value.Ordem_Cli_For
            Detalhe_Vendedor.Valor_Salvar = value.Ordem_Vendedor1
            Detalhe_Vendedor2.Valor_Salvar = value.Ordem_Vendedor2
            Detalhe_Centro_De_Custo.Valor_Salvar = value.Ordem_Centro_Custo
            Detalhe_Conta_Bancaria.Valor_Salvar = value.Ordem_Conta_Bancaria
            Detalhe_Plano_Contas3.Valor_Salvar = value.Ordem_Plano_Contas3
        End Set
    End Property

    Public Property Qtde_Registros As Integer Implements IControlador_Financeiro_Busca.Qtde_Por_Pagina
        Get
            Return Qtde_Por_Pagina
        End Get
        Set(value As Integer)
            Qtde_Por_Pagina = value
        End Set
    End Property

    Private _Formas_Recebimento_Pagamento As Classe_Formas_Recebimento_Pagamento_v2

    ''' <summary>The settlement of the accounts chosen on the screen (a new one when cleared).</summary>
    Public Property Formas_Recebimento_Pagamento As Classe_Formas_Recebimento_Pagamento_v2
        Get
            If _Formas_Recebimento_Pagamento Is Nothing Then _Formas_Recebimento_Pagamento = New Classe_Formas_Recebimento_Pagamento_v2(_Tipo_RecPag, _Tela_Origem)
            Return _Formas_Recebimento_Pagamento
        End Get
        Set(value As Classe_Formas_Recebimento_Pagamento_v2)
            _Formas_Recebimento_Pagamento = value
            Envia_Propriedade_Alterada("Formas_Recebimento_Pagamento")
        End Set
    End Property

#Region "Pesquisas"
    ''' <summary>
    ''' The accounts of the search: by the CMC-7 line or account number in Codigo_Digitavel, or by the filters, of
    ''' the kind of Tipo_RecPag (both kinds when it is neither Pagar nor Receber); by due date.
    ''' </summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta As IQueryable(Of Financeiro_Contas) = Contexto_Pesquisa.Set(Of Financeiro_Contas)()
        ' A controller of neither payables nor receivables (Nulo ...) searches both.
        If _Tipo_RecPag = Pagar_Receber.Pagar OrElse _Tipo_RecPag = Pagar_Receber.Receber Then
            Dim Codigo_RecPag = Codigo_Pagar_Receber
            Consulta = Consulta.Where(Function(C) C.Pagar_Receber = Codigo_RecPag)
        End If

        If Tipo_Pesquisa = Tipos_Pesquisa_Financeiro.Pesquisa_Por_Codigo_Interno_De_Barras Then
            Dim Codigo = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Codigo_Digitavel)
            If Codigo.Length = 30 Then
                Consulta = Consulta.Where(Function(C) C.Cheque_Chave_Unica = Codigo)
            Else
                Dim Ordem As Integer = CInt(Val(Codigo))
                Consulta = Consulta.Where(Function(C) C.Ordem = Ordem)
            End If
        Else
            Consulta = Pesquisa_Filtro.Aplicar(Consulta)
        End If
        Return Consulta.OrderBy(Function(C) C.Data_Vencimento).ThenBy(Function(C) C.Ordem)
    End Function

    ''' <summary>Checks the filters (Classe_Financeiro_Contas_Filtros_v2.Validar) before a search.</summary>
    Public Sub Valida_Preenchimento_Filtros()
        If Tipo_Pesquisa <> Tipos_Pesquisa_Financeiro.Pesquisa_Por_Codigo_Interno_De_Barras Then Pesquisa_Filtro.Validar()
    End Sub

    Public Overrides Sub Pesquisar() Implements IControlador_Financeiro_Busca.Pesquisar
        MyBase.Pesquisar()
    End Sub

    ''' <summary>
    ''' The search from its first page. Atualizar: read in a fresh context, so rows changed elsewhere show their stored
    ''' values; Acrescentar: the rows found are added to those already in Lista.
    ''' </summary>
    Public Overloads Sub Pesquisar(Atualizar As Boolean, Acrescentar As Boolean) Implements IControlador_Financeiro_Busca.Pesquisar
        If Atualizar Then
            If Contexto_Lista IsNot Contexto_Linha Then Contexto_Lista.Dispose()
            Contexto_Lista = Nothing
        End If
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Acrescentar:=Acrescentar)
    End Sub

    ''' <summary>
    ''' Reads into Lista the accounts of the financial order Ordem_Pai (a movement's Ordem_Financeiro) of the kind
    ''' of Tipo_RecPag, or of both kinds with Todos_Tipos; by due date.
    ''' </summary>
    Public Sub Pesquisar_Por_Ordem_Pai(Ordem_Pai As Integer, Optional Todos_Tipos As Boolean = False)
        Dim Consulta = Contexto_Lista.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem_Pai = Ordem_Pai)
        If Not Todos_Tipos Then
            Dim Codigo_RecPag = Codigo_Pagar_Receber
            Consulta = Consulta.Where(Function(C) C.Pagar_Receber = Codigo_RecPag)
        End If
        Executa_Pesquisa(Consulta.OrderBy(Function(C) C.Data_Vencimento).ThenBy(Function(C) C.Ordem), 1)
    End Sub

    ''' <summary>
    ''' Reads into Lista the account Ordem_Conta with the accounts related to it: those it was renegotiated or
    ''' grouped into, those that came from it, and those of the same financial order.
    ''' </summary>
    Public Sub Pesquisar_Por_Ordem_Conta(Ordem_Conta As Integer)
        Dim Conta = Contexto_Lista.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem = Ordem_Conta).FirstOrDefault()
        Dim Pai As Integer = If(Conta Is Nothing, 0, Conta.Ordem_Pai)
        Dim Relacao As Integer = If(Conta Is Nothing, 0, Conta.Ordem_Financeiro_Relacao)
        Dim Agrupado As Integer = If(Conta Is Nothing, 0, If(Conta.Ordem_Renegociado_Agrupado, 0))
        Dim Consulta = Contexto_Lista.Set(Of Financeiro_Contas)().Where(
            Function(C) C.Ordem = Ordem_Conta OrElse C.Ordem_Financeiro_Relacao = Ordem_Conta OrElse C.Ordem_Renegociado_Agrupado = Ordem_Conta OrElse
                        (Pai <> 0 AndAlso C.Ordem_Pai = Pai) OrElse (Relacao <> 0 AndAlso C.Ordem = Relacao) OrElse (Agrupado <> 0 AndAlso C.Ordem = Agrupado))
        Executa_Pesquisa(Consulta.OrderBy(Function(C) C.Data_Vencimento).ThenBy(Function(C) C.Ordem), 1)
    End Sub

    Public Sub Adicionar_Handler_Pesquisa_Concluida(Acao As Action) Implements IControlador_Financeiro_Busca.Adicionar_Handler_Pesquisa_Concluida
        _Acoes_Concluida.Add(Acao)
    End Sub

    Public Sub Adicionar_Handler_Pesquisa_Cancelada(Acao As Action) Implements IControlador_Financeiro_Busca.Adicionar_Handler_Pesquisa_Cancelada
        _Acoes_Cancelada.Add(Acao)
    End Sub

    Private Sub Avisar_Fim_Pesquisa(sender As Object, e As Pesquisa_ConcluidaEventArgs)
        ' A failed search is handled by whoever was told of it.
        If e.Exception IsNot Nothing AndAlso _Acoes_Cancelada.Count > 0 Then e.Handled = True
        For Each Acao In If(e.Exception Is Nothing, _Acoes_Concluida, _Acoes_Cancelada).ToList()
            Acao.Invoke()
        Next
    End Sub
#End Region

    ''' <summary>
    ''' What a customer owes on receivables still open (their value less what was paid of them): the part of the
    ''' credit limit in use.
    ''' </summary>
    Public Shared Function Limite_Credito_Utilizado_Cli_For(Ordem_Cli_For As Integer) As Decimal
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Using Contexto = S9DbContext.Conectar(Conexao_Atual, Ambiente.Banco_Dados.Caminho_ArqID)
            Return If(Contexto.Set(Of Financeiro_Contas)().
                Where(Function(C) C.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Pagar_Receber = Receber AndAlso C.Situacao = Aberto).
                Sum(Function(C) CType(C.Valor_Total - C.Valor_Pago, Decimal?)), 0D)
        End Using
    End Function

    ''' <summary>Raises Campo_Corporate unless the licence grants the Corporate edition.</summary>
    Public Sub Validar_Corporate()
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Throw New Campo_Corporate("Corporate", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If
    End Sub

    ''' <summary>Drops the unsaved changes of the account being edited (its stored values come back).</summary>
    Public Sub Descartar_Aleracoes_Linha()
        Cancela_Alteracoes()
        If Linha IsNot Nothing Then Linha = Linha
    End Sub

    ''' <summary>Writes the account with the code fields chosen in the Detalhe_* fields.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing Then
            Linha.Ordem_Filial = Ordem(Detalhe_Filial)
            Linha.Ordem_Caixa = Ordem(Detalhe_Caixa)
            Linha.Ordem_Cli_For = Ordem(Detalhe_Cli_For)
            Linha.Ordem_Vendedor1 = Ordem(Detalhe_Vendedor)
            Linha.Ordem_Vendedor2 = Ordem(Detalhe_Vendedor2)
            Linha.Ordem_Centro_Custo = Ordem(Detalhe_Centro_De_Custo)
            Linha.Ordem_Conta_Bancaria = Ordem(Detalhe_Conta_Bancaria)
            Linha.Ordem_Plano_Contas3 = Ordem(Detalhe_Plano_Contas3)
            If String.IsNullOrEmpty(Linha.Pagar_Receber) Then Linha.Pagar_Receber = Codigo_Pagar_Receber
        End If
        MyBase.Gravar_Linha()
    End Sub

    Protected Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

End Class
