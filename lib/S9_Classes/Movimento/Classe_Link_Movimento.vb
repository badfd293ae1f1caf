Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The movement shown from a link (its Linha, read by Acha1: branch, customer, sellers, posting flags and
''' situations), found by its own key or through an account it made, with its delivery, whether its items are all
''' services, and the settlement it was received or paid with (Controlador_Formas_Recebimento_Pagamento).
''' Habilita_Botoes: the link's buttons to other links are enabled.
''' </summary>
Public Class Classe_Link_Movimento
    Inherits S9Classe_Dados(Of Movimento)

    Public Property Habilita_Botoes As Boolean = True

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The movement read by Acha1.</summary>
    Public ReadOnly Property Movimento As Movimento
        Get
            Return Linha
        End Get
    End Property

    Private _Movimento_Entrega As New Movimento_Entrega
    ''' <summary>The delivery of the movement (an empty one, with no situation, when it has none).</summary>
    Public ReadOnly Property Movimento_Entrega As Movimento_Entrega
        Get
            Return _Movimento_Entrega
        End Get
    End Property

    Private _Somente_Servicos As Boolean
    ''' <summary>The movement has items and all of them are services.</summary>
    Public ReadOnly Property Somente_Servicos As Boolean
        Get
            Return _Somente_Servicos
        End Get
    End Property

    Private _Controlador_Formas_Recebimento_Pagamento As Classe_Formas_Recebimento_Pagamento_v2
    ''' <summary>The receipt (exit) or payment (entry) of the movement, with the forms it was settled with.</summary>
    Public ReadOnly Property Controlador_Formas_Recebimento_Pagamento As Classe_Formas_Recebimento_Pagamento_v2
        Get
            Return _Controlador_Formas_Recebimento_Pagamento
        End Get
    End Property

    ''' <summary>
    ''' Reads the movement of key Ordem with its delivery, its items' kinds and commissioned party, and its
    ''' settlement.
    ''' </summary>
    Public Overloads Function Acha1(Ordem As Integer) As Boolean
        Dim Achou = Acha1(Function(M) M.Ordem = Ordem, Nothing, True)
        If Not Achou Then Return False
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            _Movimento_Entrega = If(Contexto.Set(Of Movimento_Entrega)().AsNoTracking().Where(Function(E) E.Ordem_Movimento = Ordem).
                OrderByDescending(Function(E) E.Ordem).FirstOrDefault(), New Movimento_Entrega)
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().Where(Function(I) I.Ordem_Movimento = Ordem).ToList()
            _Somente_Servicos = Itens.Count > 0 AndAlso Itens.All(Function(I) I.Tipo = Servico)
            Linha.Ordem_Comissionado = Itens.Select(Function(I) I.Ordem_Comissionado).FirstOrDefault(Function(C) C <> 0)
        End Using
        Dim Entrada = Linha.Entrada_Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        _Controlador_Formas_Recebimento_Pagamento = New Classe_Formas_Recebimento_Pagamento_v2(
            If(Entrada, Enumerador.Financeiro.Pagar_Receber.Pagar, Enumerador.Financeiro.Pagar_Receber.Receber),
            If(Entrada, Enumerador.Financeiro.Tela_De_Origem.Entradas, Enumerador.Financeiro.Tela_De_Origem.Movimento),
            Linha.Ordem_Cli_For, Linha.Ordem_Filial)
        _Controlador_Formas_Recebimento_Pagamento.Acha1(Ordem)
        Envia_Propriedade_Alterada("")
        Return True
    End Function

    ''' <summary>
    ''' The movement that made the account Ordem_Conta: the one whose financial order is the account's parent (or
    ''' the account itself when it has none); 0 when it came from no movement.
    ''' </summary>
    Public Function Retorna_Ordem_Movimento_Pelo_Financeiro(Ordem_Conta As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Pai = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem = Ordem_Conta).Select(Function(C) C.Ordem_Pai).FirstOrDefault()
            Dim Financeiro = If(Pai <> 0, Pai, Ordem_Conta)
            Return Contexto.Set(Of Movimento)().Where(Function(M) M.Ordem_Financeiro = Financeiro).Select(Function(M) M.Ordem).FirstOrDefault()
        End Using
    End Function

End Class
