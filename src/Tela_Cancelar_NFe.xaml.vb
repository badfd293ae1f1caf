' A WPF screen for cancelling an NFe. F2 or the cancel button runs the cancellation on a
' background task through the NFe event controller, which is reached from the movement controller
' passed to the constructor. On success it sets a flag and writes a log. Any failure is sent back
' to the UI thread as a dialog. Voltar hides the screen with an animation and then raises
' Fechou_Tela carrying that flag. Side buttons open an XML viewer and toggle an information panel
' driven by storyboards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Cancelar_NFe
    Inherits UserControl

    Private _Controlador_Movimento As Classe_Movimento
    Private _Tela_Raiz_Pai As Grid
    Private _Tela_Em_Si_Pai As Grid
    ''' <summary>
    ''' Tracks whether the "Mostra_Permissoes" panel is currently shown, so Mostra_Extemporaneo
    ''' knows which storyboard to run next.
    ''' </summary>
    Private _Menu_Aberto As Boolean
    Private UC_Cancelar As New UC_Cancelar_NFe_Tipo_Cancelamento
    ''' <summary>
    ''' Becomes True only after a Cancelar_NFe call returns without throwing, and is never reset
    ''' back to False while the screen stays open.
    ''' </summary>
    Private _Cancelou_Nfe As Boolean = False

    Public ReadOnly Property Tela_Enum() As Enumerador.Tela_Origem_Logs
        Get
            ' Fixed origin tag that Grava_Log passes to every log this screen writes.
            Return Enumerador.Tela_Origem_Logs.NFe_Cancelar
        End Get
    End Property

    ''' <summary>
    ''' Evento chamado assim que a tela é fechada
    ''' </summary>
    Public Event Fechou_Tela(ByVal Cancelou As Boolean)


#Region "Propriedades"

    Protected WithEvents _Controlador_Documentos_Fiscais As Classe_Movimento_Documentos_Fiscais

    Public ReadOnly Property Controlador() As Classe_NFe_Eventos
        Get
            ' Walks the controller chain anew on every read, so it always returns whatever event
            ' controller the movement controller holds at that moment.
            Return _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos
        End Get
    End Property

#End Region

#Region "Construtor"

    Public Sub New(ByVal Controlador_Movimento As Classe_Movimento, ByVal Tela_Raiz_Pai As Grid, ByVal Tela_Em_Si_Pai As Grid, _
                   ByVal Tipo_Evento As Enumerador.Movimento.NFe.Tipo_Evento)

        ' This call is required by the designer.
        InitializeComponent()

        _Controlador_Movimento = Controlador_Movimento
        _Controlador_Documentos_Fiscais = _Controlador_Movimento.Controlador_Documentos_Fiscais

        _Tela_Raiz_Pai = Tela_Raiz_Pai
        _Tela_Em_Si_Pai = Tela_Em_Si_Pai

        _Cancelou_Nfe = False

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Controlador_Movimento

        ' The title depends only on the operation type: Saida gives the exit caption, and every
        ' other type falls to the entry caption.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida Then
            Titulo_Tela.Text = "Informações da Saída"
        Else
            Titulo_Tela.Text = "Informações da Entrada"
        End If

    End Sub

#End Region

#Region "Métodos"

    Public Sub Exibir_Tela()
        Modulo_Animacoes.Exibir_Tela(Me, _Tela_Raiz_Pai, _Tela_Em_Si_Pai)
    End Sub

    Public Sub Exibir_Dialogo(ByVal Titulo As String, ByVal Mensagem As String, _
                           Optional ByVal Retorno_Foco As UIElement = Nothing, _
                           Optional ByVal Dialogo_Erro As Boolean = False)
        ' Tela_Em_Si is the element the dialog covers, and the dialog is hosted in the root grid
        ' given to the constructor.
        Dialogo.Exibir(_Tela_Raiz_Pai, Tela_Em_Si, Titulo, Mensagem, _Retorno_Foco:=Retorno_Foco, _Retorno_Foco_Pre_Definido_Valido:=False, _
                        Dialogo_Erro:=Dialogo_Erro, _Forcar_Modo_Execucao:=True)
    End Sub

#End Region

#Region "Funções do Tela"

    Private Sub Tela_Cancelar_NFe_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F2
                B_Cancelar_Click(sender, e)
                e.Handled = True
            Case Key.Escape
                ' Unlike B_Voltar, this path hides the screen without raising Fechou_Tela.
                Modulo_Animacoes.Ocultar_Tela(Me)
                e.Handled = True
        End Select
    End Sub

#End Region

#Region "Objetos da Tela"

#Region "Funções"

    Private Sub B_Cancelar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Cancelar.Click
        Enviar_Dados()
    End Sub

    <DebuggerStepThrough()> _
    Public Async Sub Enviar_Dados()
        ' This stays Nothing unless the justification error below matches, so the dialog then has
        ' no control to return focus to.
        Dim Controle_Foco_Erro As Control

        Await Task.Run(Sub()
                           Try
                               ' The key is read before the cancel call so the log names the NFe
                               ' that was targeted.
                               Dim Chave As String = Controlador.Linha.Chave_NFe
                               Controlador.Cancelar_NFe()

                               ' Set as soon as Cancelar_NFe returns without throwing, even if
                               ' the log fails. It is reported to the caller when the screen is
                               ' closed with Voltar.
                               _Cancelou_Nfe = True

                               ' If writing the log throws, the Catch below shows that error even
                               ' though the NFe was already cancelled.
                               Grava_Log("NFe Chave '" & Chave & "' Cancelada", S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Saida_Item)

                           Catch ex As Exception
                               ' The exception is raised on a pool thread, so the field update and
                               ' the dialog are posted back through the Dispatcher to touch
                               ' controls.
                               Dispatcher.BeginInvoke(New UiCallback(
                                   Sub()
                                       ' The match is on the exact message text. If the controller
                                       ' changes this wording, the field highlight and the focus
                                       ' return are silently skipped.
                                       If ex.Message = "O campo 'Justificativa' deve ter pelo menos 15 caracteres. Favor corrigir." Then
                                           Controle_Foco_Erro = Text_Justificativa
                                           Text_Justificativa.Mensagem_Erro = ex.Message
                                       End If
                                       Exibir_Dialogo("Atenção", ex.Message, Controle_Foco_Erro)
                                   End Sub))
                           End Try
                       End Sub)
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Voltar.Click
        ' Fechou_Tela is raised only after the fade-out callback runs, so the listener receives
        ' the flag once the screen is fully hidden.
        Modulo_Animacoes.Ocultar_Tela(Me, _CallBack_Opacidade_Final:=Sub()
                                                                          RaiseEvent Fechou_Tela(_Cancelou_Nfe)
                                                                      End Sub)
    End Sub

    Private Sub B_XML_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_XML.Click
        Try
            Dim Tela_XML = New Tela_Ver_XML(B_XML)

            ' This is the same object that the Controlador property returns, so the viewer is
            ' bound to the NFe being cancelled.
            Tela_XML.DataContext = _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos

            Modulo_Animacoes.Exibir_Tela(Tela_XML, Me.Tela_Raiz, Tela_Em_Si, _Objeto_Foco_Inicial:=Tela_XML.B_Voltar)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

    Private Sub Mostra_Extemporaneo(Optional ByVal Somente_Esconder As Boolean = False)
        Dim Animacao_Menu_Pai As New Storyboard

        ' When the panel is already closed, a hide-only request does nothing. Otherwise the call
        ' acts as a toggle, including a hide-only request while the panel is open.
        If _Menu_Aberto = False And Somente_Esconder = True Then
            Exit Sub
        ElseIf _Menu_Aberto = False Then
            Animacao_Menu_Pai = CType(Me.FindResource("Mostra_Permissoes"), Storyboard)
            _Menu_Aberto = True
            Dim Ao_Completar_Mostrar As EventHandler = Nothing
            Ao_Completar_Mostrar = Sub(s, ev)
                                       ' Each handler removes itself on first completion, so
                                       ' repeated toggles do not pile up handlers on the
                                       ' storyboard taken from FindResource.
                                       RemoveHandler Animacao_Menu_Pai.Completed, Ao_Completar_Mostrar
                                       Call New UiCallback(Sub()
                                                               UC_Cancelar.Extemporaneo.Focus()
                                                           End Sub).Invoke()
                                   End Sub
            AddHandler Animacao_Menu_Pai.Completed, Ao_Completar_Mostrar
            ' Tag always holds the inverse of _Menu_Aberto: False while the panel is shown, True
            ' while it is hidden.
            Botao_Info.Tag = False
        Else
            Animacao_Menu_Pai = CType(Me.FindResource("Esconde_Permissoes"), Storyboard)
            _Menu_Aberto = False
            Dim Ao_Completar_Esconder As EventHandler = Nothing
            Ao_Completar_Esconder = Sub(s, ev)
                                        RemoveHandler Animacao_Menu_Pai.Completed, Ao_Completar_Esconder
                                        Call New UiCallback(Sub() B_Voltar.Focus()).Invoke()
                                    End Sub
            AddHandler Animacao_Menu_Pai.Completed, Ao_Completar_Esconder
            Botao_Info.Tag = True
        End If

        Animacao_Menu_Pai.Begin()
    End Sub

#End Region

#Region "Click"

    Private Sub Botao_Info_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Info.Click
        Mostra_Extemporaneo()
    End Sub
#End Region

#End Region

#Region "Logs"

    ''' <summary>
    ''' Sub utilizada para gravar o log desejado nesta tela. A mesma já tem as informações padrões para gravação de log automatizada.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)
        ' Every entry uses the Eltavel_9 module, INFO level and this screen's origin, and is
        ' forced to the current branch's Ordem.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Eltavel_9, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.INFO, Descricao, _
                               _Forcar_Grava_Filial:=S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

#End Region

End Class
