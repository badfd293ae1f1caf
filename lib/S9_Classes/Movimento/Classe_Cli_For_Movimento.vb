Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The customer or supplier of a movement: a Classe_Cli_For that finds the person by code or key
''' among the active rows, as a movement may only be made for an active one.
''' </summary>
Public Class Classe_Cli_For_Movimento
    Inherits Classe_Cli_For

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reads the active customer or supplier of the code into Linha. The other arguments (the
    ''' screen's search of overdue accounts) are kept for the callers.
    ''' </summary>
    Public Function Acha1_Movimento_Codigo(Codigo As Object, Optional Tela As Object = Nothing, Optional Pesquisar_Contas_Atrasadas As Boolean = False, Optional Prazo_Dias_Atraso As Integer = 0, Optional Somente_Ativos As Boolean = True) As Boolean
        Contas_Atrasadas = 0
        If Codigo Is Nothing OrElse Not IsNumeric(Codigo) Then Return False
        If Not Acha1(CLng(Codigo), Somente_Ativos, False) Then Return False
        If Pesquisar_Contas_Atrasadas Then
            Carencia_Atraso = Prazo_Dias_Atraso
            Contas_Atrasadas = Query_Contas_Atrasadas.Count
        End If
        Return True
    End Function

    ''' <summary>Days after the due date before an open receivable counts as overdue.</summary>
    Public Property Carencia_Atraso As Integer

    ''' <summary>How many overdue receivables the customer has (set from Query_Contas_Atrasadas).</summary>
    Public Property Contas_Atrasadas As Integer

    ''' <summary>Forgets the overdue receivables counted, so they are counted again from Query_Contas_Atrasadas.</summary>
    Public Sub Limpar_Query_Contas_Atrasadas()
        Contas_Atrasadas = 0
    End Sub

    ''' <summary>
    ''' The customer's (Linha) receivables still open whose due date, plus Carencia_Atraso days, has
    ''' passed.
    ''' </summary>
    Public ReadOnly Property Query_Contas_Atrasadas As IQueryable(Of Financeiro_Contas)
        Get
            Dim Ordem_Cli_For = If(Linha Is Nothing, 0, Linha.Ordem)
            Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Dim Limite = Date.Today.AddDays(-Carencia_Atraso)
            Return Contexto_Lista.Set(Of Financeiro_Contas)().
                Where(Function(C) C.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Pagar_Receber = Receber AndAlso C.Situacao = Aberto AndAlso C.Data_Vencimento < Limite)
        End Get
    End Property


    ''' <summary>Reads the customer or supplier of the key into Linha.</summary>
    Public Function Acha1_Movimento_Ordem(Ordem As Integer) As Boolean
        Return Acha1(Ordem, False, True)
    End Function

    ''' <summary>
    ''' Reads the customer or supplier of the key into Linha (only an active one with Somente_Ativos) and, with
    ''' Pesquisar_Contas_Atrasadas, counts its overdue receivables (Contas_Atrasadas) as Acha1_Movimento_Codigo does.
    ''' Tela and Verificar_Limite_Credito are the screen's and are kept for the callers.
    ''' </summary>
    Public Function Acha1_Movimento_Ordem(Ordem As Integer, Tela As Object, Pesquisar_Contas_Atrasadas As Boolean, Prazo_Dias_Atraso As Integer,
                                          Verificar_Limite_Credito As Boolean, Somente_Ativos As Boolean) As Boolean
        Contas_Atrasadas = 0
        If Not Acha1(Ordem, Somente_Ativos, True) Then Return False
        If Pesquisar_Contas_Atrasadas Then
            Carencia_Atraso = Prazo_Dias_Atraso
            Contas_Atrasadas = Query_Contas_Atrasadas.Count
        End If
        Return True
    End Function

    ''' <summary>Reads Linha again from the database (another screen may have changed it); False when it is gone.</summary>
    Public Function Acha1_Recarregar() As Boolean
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Return False
        Return Acha1(Linha.Ordem, False, True)
    End Function

    ''' <summary>Points each sub-table of the register (branch, sellers, class, bank account, carrier, default operations) at the row Linha names.</summary>
    Public Sub Localiza_Sub_Tabelas()
        If Linha Is Nothing Then Exit Sub
        Detalhe_Filial.Valor_Salvar = Chave(Linha.Ordem_Filial)
        Detalhe_Vendedor1.Valor_Salvar = Chave(Linha.Ordem_Vendedor)
        Detalhe_Vendedor2.Valor_Salvar = Chave(Linha.Ordem_Vendedor2)
        Detalhe_Classe_Cli_For.Valor_Salvar = Chave(Linha.Ordem_Classe)
        Detalhe_Conta_Bancaria.Valor_Salvar = Chave(Linha.Ordem_Conta_Cobranca)
        Detalhe_Transportadora.Valor_Salvar = Chave(Linha.Ordem_Transportadora)
        Detalhe_Op_Saida.Valor_Salvar = Chave(Linha.Ordem_Operacao_Padrao_Saida)
        Detalhe_Op_Entrada.Valor_Salvar = Chave(Linha.Ordem_Operacao_Padrao_Entrada)
    End Sub

    ''' <summary>The country of the customer as the movement's quick edit picks it (Carrega_Detalhe_Paises makes it).</summary>
    Public Shadows ReadOnly Property Detalhe_Paises As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Paises, View_Cli_For_Movimento)

    ''' <summary>Makes the country sub-table the movement's quick edit opens.</summary>
    Public Sub Carrega_Detalhe_Paises()
        If _Detalhe_Paises Is Nothing Then _Detalhe_Paises = New S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Paises, View_Cli_For_Movimento)(Conexao, "Codigo", "Nome", "Ordem")
    End Sub

    Private Shared Function Chave(Ordem As Integer) As Object
        Return If(Ordem = 0, Nothing, CObj(Ordem))
    End Function

    ''' <summary>How many reservations the customer has open (exits of a reservation operation neither effected nor undone).</summary>
    Public ReadOnly Property Reservas_Abertas As Integer
        Get
            Return Movimentos_Abertos(Codigos(Operacao_Saida.Reserva))
        End Get
    End Property

    ''' <summary>How many sales orders the customer has open (orders, typed or confirmed, whose goods were neither delivered nor the order undone).</summary>
    Public ReadOnly Property Encomendas_Abertas As Integer
        Get
            Return Movimentos_Abertos(Codigos(Operacao_Saida.Pedido_Venda, Operacao_Saida.PEDIDO_DE_VENDA), True)
        End Get
    End Property

    ''' <summary>How many purchase orders the supplier has open (typed or confirmed, neither received nor undone).</summary>
    Public ReadOnly Property Pedidos_Abertos As Integer
        Get
            Return Movimentos_Abertos(Codigos(Operacao_Entrada.Pedido_Compra, Operacao_Entrada.Pedido_de_Compra), True)
        End Get
    End Property

    Private Shared Function Codigos(ParamArray Tipos() As [Enum]) As List(Of String)
        Return Tipos.Select(Function(T) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(T))).ToList()
    End Function

    ''' <summary>How many movements of Linha of the operation kinds given are still open (stock not effected, unless Confirmados, an order confirmed being open till its goods go; not undone).</summary>
    Private Function Movimentos_Abertos(Tipos As List(Of String), Optional Confirmados As Boolean = False) As Integer
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Return 0
        Dim Ordem_Cli_For = Linha.Ordem
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Return Contexto.Set(Of View_Movimento_Pesquisa)().Count(Function(M) M.Ordem_Cli_For = Ordem_Cli_For AndAlso Tipos.Contains(M.Tipo) AndAlso
                                                                        (Confirmados OrElse Not M.Estoque_Efetivado) AndAlso Not M.Desefetivado)
        End Using
    End Function

    ''' <summary>An e-mail of the person (Linha): the first of its contacts that has one ("" when none).</summary>
    Public Function Retorna_Um_Email() As String
        If Linha Is Nothing Then Return ""
        Dim Ordem_Cli_For = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return If(Contexto.Set(Of Cli_For_Contatos)().Where(Function(C) C.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Email <> "").OrderBy(Function(C) C.Ordem).Select(Function(C) C.Email).FirstOrDefault(), "")
        End Using
    End Function

End Class
