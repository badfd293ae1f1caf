' Shows the "remove from protest" financial notice and, when an origin item is clicked, opens the
' detail screen that matches that record's origin code. Configurar must run before anything else.
' It stores the parent screen, and the Controlador getter reaches through that parent's own parent
' to fetch and cache the controller, so reading Controlador earlier fails with a null reference.
' F1 opens help keyed by Tela_Enum, and Grava_Log uses the same value to tag its log entries.
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Recursos
Imports S9_Telas.Classes_Diversos
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Partial Public Class UC_Retirar_Do_Protesto

#Region "Propriedades"

    ''' <summary>
    ''' Public and settable, so changing it redirects both the F1 help topic and the screen origin
    ''' recorded by Grava_Log.
    ''' </summary>
    Public Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Financeiro_Aviso_Tarefas_Retirar_Protesto

    Private _Tela_Pai As UC_Telas_Financeiro
    Public ReadOnly Property Tela_Pai() As UC_Telas_Financeiro
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets Handles clauses on this class subscribe to the controller's events. Once
    ''' filled, the field is kept, so a controller later swapped on the parent is not picked up.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Aviso_Retirar_Protesto
    Public ReadOnly Property Controlador() As Classe_Aviso_Retirar_Protesto
        Get
            If _Controlador Is Nothing Then
                ' Needs _Tela_Pai set by Configurar; the controller lives two levels up, on the
                ' parent's parent.
                _Controlador = Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Retirar_Protesto
            End If
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Inicialização"

    Private _Espera_Circular As New Espera_Circular
    Private _Quantidade_Registros_Originais As Long = 0
    Private _Inicializado As Boolean = False

    ''' <summary>
    ''' Configura a Tela para a utilização desse Controle
    ''' </summary>
    Public Sub Configurar(ByVal Tela_Pai As UC_Telas_Financeiro)
        ' Salva a Tela que está solicitando o uso desse Objeto
        _Tela_Pai = Tela_Pai

        ' Configura a Tela com o Contexto de dados a ser utilizado
        Me.DataContext = Controlador
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Compares the item's Tela_Origem against codes read from the enumerator with Ler_Codigo.
    ''' Receivable and payable accounts, both cheque kinds and both complementary notes open the
    ''' same accounts link screen. Cash, movement, customer credit and ledger each open their own
    ''' screen, and a code matching no case does nothing.
    ''' </summary>
    Private Sub Origem_Clicada(sender As Object, e As Botao_Clicado_EventArgs)
        ' Implicit conversion from e.Item, so an item of any other type throws an
        ' InvalidCastException here.
        Dim Cobr As View_Financeiro_Cobranca_Passos = e.Item
        Select Case Cobr.Tela_Origem
            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Conta_Receber),
                 Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Conta_Pagar)
                Dim conta As New Tela_Link_Financeiro_Contas(Cobr.Ordem_Conta, True, False, False, False)
                ' Every branch passes the same placement and flag arguments and differs only in
                ' the screen, so changing how these screens open means editing each call.
                Exibir_Tela(conta, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True,
                            300, 0, True,
                            Nothing, Nothing, True, Nothing)
            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Cheque_Pago_Na_Data),
                 Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Cheque_Recebido_Para_Data)
                Dim conta As New Tela_Link_Financeiro_Contas(Cobr.Ordem_Conta, True, False, False, False)
                Exibir_Tela(conta, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True,
                            300, 0, True,
                            Nothing, Nothing, True, Nothing)
            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Caixa)
                Dim tela As New Tela_Link_Caixa(Cobr.Ordem_Conta, False)
                Exibir_Tela(tela, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Movimento)
                ' Ordem_Conta identifies the financial record, not the movement, so it is
                ' translated through the grandparent's controller before the movement screen is
                ' built.
                Dim Ordem_Movimento As Integer = Tela_Pai.Tela_Pai.Controlador.Retorna_Ordem_Movimento_Referente_Financeiro(Cobr.Ordem_Conta)

                Dim movimento As New Tela_Link_Movimento(Ordem_Movimento, True, False)
                Exibir_Tela(movimento, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Baixa_Contas_Receber_NF),
                 Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Pre_Cliente_NF)
                Dim tela As New Tela_Link_Credito_Cliente(Cobr.Ordem_Conta, True, True)
                Exibir_Tela(tela, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Conta_Caderno)
                Dim _caderno As New Tela_Link_Conta_Caderno(Cobr.Ordem_Conta, True)
                Exibir_Tela(_caderno, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Nota_Complementar_De_Venda),
                 Ex_Enumeradores.Ler_Codigo(Financeiro.Tela_De_Origem.Nota_Complementar_De_Devolucao)
                Dim conta As New Tela_Link_Financeiro_Contas(Cobr.Ordem_Conta, True, False, False, False)
                Exibir_Tela(conta, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True,
                            300, 0, True,
                            Nothing, Nothing, True, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Only F1 is consumed; every other key gets Handled reset to False so it keeps routing.
    ''' </summary>
    Private Sub UC_Retirar_Do_Protesto_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1 : Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Grade_Avisos(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local persists per instance across Loaded events, which can fire again when the
        ' control re-enters the visual tree. Anything added after the flag therefore runs only on
        ' the first load.
        Static _loadedOnce As Boolean = False
        If _loadedOnce Then Return
        _loadedOnce = True
    End Sub

    <DebuggerStepThrough()>
    Public Async Sub Atualizar_Grid(ByVal Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)
        ' The assert only fires in debug builds and checks that Configurar ran first.
        System.Diagnostics.Debug.Assert(Tela_Pai IsNot Nothing, "Variável Tela_Pai não foi Iniciada")
    End Sub

    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Tipo_Log, Optional ByVal Buscados As String = "")
        ' Fixes the module, user log level and current branch order, so callers supply only the
        ' text, type and optional searched terms.
        Gravar_Log(Modulo_Log.Telas, Tela_Enum, Tipo, Nivel_Log.Usuário, Descricao, 0, 0, Buscados, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

#End Region

End Class
