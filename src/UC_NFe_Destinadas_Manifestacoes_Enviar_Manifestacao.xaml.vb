' A user control that sends a manifestation event for the NF-e selected on the parent screen,
' using the parent's controller as its data context. The send button or F2 first builds the XML,
' and a non-empty result is shown as a message that stops the send. Otherwise it awaits the
' controller's send, logs the answer and shows it. Escape or Voltar hides the control and then
' refreshes the parent's available actions. A context menu shows the sent or returned XML of the
' current event.
#Region "Imports"

Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Drawing
Imports S9_Funcoes
Imports TXTextControl
Imports System.Net.Mail
Imports S9_Classe_Dados.Util
Imports S9_Recursos

#End Region

Public Class UC_NFe_Destinadas_Manifestacoes_Enviar_Manifestacao

#Region "Variáveis"

    ''' <summary>
    ''' Parent screen that supplies the controller used for binding, sending and reading events.
    ''' </summary>
    Dim _Tela_Pai As NfeDestinadasScreen

#End Region

#Region "Construtores"

    Public Sub New(ByVal Tela_Pai As NfeDestinadasScreen)

        Me.InitializeComponent()

        _Tela_Pai = Tela_Pai

        ' Bindings in the XAML resolve against the parent's controller, so this control shows the
        ' parent's current data.
        Me.DataContext = _Tela_Pai.Controlador

    End Sub

#End Region

#Region "Métodos"

    Private Async Sub Enviar_Manifestacao()

        'Gera o conteúdo do XML
        Dim XML_e As String

        'Chama a classe
        Dim NFe As New S9_Fiscal.Manifestacao

        'Monta o XML
        XML_e = NFe.Gerar_XML(Tela_Pai:=_Tela_Pai.Controlador)

        'Verificar em caso de alguma retorno do gerador de XML ser diferente de vazio
        If XML_e <> "" Then

            Dialogo.Exibir(Tela_Raiz:=Me.Tela_Raiz, Tela_Conteudo:=Tela_Em_Si, Titulo:="Atenção", Mensagem:=XML_e, Textos_Botoes:=Nothing, Funcoes_Botoes:=Nothing,
                           Enter_Padrao:=Nothing, Tamanho:=Tamanhos_Dialogo_Modal.Media_Pequeno_Alt, Icones_Botoes:=Nothing, Elemento_Foco_Ao_Fechar:=B_Enviar_Manifestacao)
            Exit Sub

        End If

        ' Sends the event to the SEFAZ and shows its answer (or why it was not reached).
        B_Enviar_Manifestacao.IsEnabled = False
        Dim Resposta As String = Await _Tela_Pai.Controlador.Enviar_Manifestacao()
        B_Enviar_Manifestacao.IsEnabled = True
        ' The log entry pairs the note's key with the raw answer text, whatever the outcome.
        Gravar_Log("Enviou a manifestação da NF-e de chave " & _Tela_Pai.Controlador.Linha.Chave_NFe & ": " & Resposta)

        ' After a completed send, focus goes to Voltar rather than back to the send button, unlike
        ' the message path above.
        Dialogo.Exibir(Tela_Raiz:=Me.Tela_Raiz, Tela_Conteudo:=Tela_Em_Si, Titulo:="Atenção", Mensagem:=Resposta, Textos_Botoes:=Nothing, Funcoes_Botoes:=Nothing,
                       Enter_Padrao:=Nothing, Tamanho:=Tamanhos_Dialogo_Modal.Media_Pequeno_Alt, Icones_Botoes:=Nothing, Elemento_Foco_Ao_Fechar:=B_Voltar)

    End Sub

    Private Sub Exibir_Tela_Ver_XML(ByVal XML As String)

        ' Both null and empty XML give the same message instead of opening the viewer.
        If String.IsNullOrEmpty(XML) Then

            'Exibe o diálogo
            Dialogo.Exibir(Tela_Raiz:=Me.Tela_Raiz,
                           Tela_Conteudo:=Tela_Em_Si,
                           Titulo:="Atenção",
                           Mensagem:="Não existe conteúdo para ser exebido.",
                           Textos_Botoes:=Nothing,
                           Funcoes_Botoes:=Nothing,
                           Enter_Padrao:=Nothing,
                           Tamanho:=Tamanhos_Dialogo_Modal.Media_Pequeno_Alt,
                           Icones_Botoes:=Nothing,
                           Elemento_Foco_Ao_Fechar:=B_Voltar)

            Exit Sub

        End If

        ' When the viewer closes, focus returns to Voltar.
        Dim Exibir_XML As Tela_Ver_XML = New Tela_Ver_XML(XML:=XML, Retorno_Foco:=B_Voltar)

        'Exibe a tela
        Modulo_Animacoes.Exibir_Tela(Tela_Apresentar:=Exibir_XML,
                                     Tela_Inserir:=Me.Tela_Raiz,
                                     Tela_Conteudo:=Me.Tela_Em_Si)

    End Sub

#End Region

#Region "Eventos"

#Region "Botões"

    Private Sub B_Enviar_Manifestacao_Click() Handles B_Enviar_Manifestacao.Click

        ' Not awaited: the handler returns at once, and the send goes on in Enviar_Manifestacao.
        Enviar_Manifestacao()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        'Ocula a tela
        Modulo_Animacoes.Ocultar_Tela(Me,
                                      300,
                                      0,
                                      True,
                                      Sub()

                                          ' Runs only after the hide animation ends; the cast
                                          ' gives access to the selected note (Linha) whose action
                                          ' availability is rechecked.
                                          _Tela_Pai.Verificar_Disponibilidade_Acoes_NFe(CType(_Tela_Pai.Controlador, JaltaRioClasse_Dados(Of NFe_Destinadas_Notas, S9DbContext)).Linha)

                                          _Tela_Pai.B_Enviar_Manifestacao.Focus()

                                      End Sub,
                                      False,
                                      Nothing)

    End Sub

#End Region

#Region "Teclado"

    Private Sub UC_NFe_Destinadas_Manifestacoes_Enviar_Manifestacao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front, and Case Else undoes this so unlisted keys still
        ' reach other handlers.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                If B_Enviar_Manifestacao.IsEnabled = True Then

                    B_Enviar_Manifestacao.Focus()

                    B_Enviar_Manifestacao_Click()

                End If

            Case Key.Escape

                If B_Voltar.IsEnabled = True Then

                    ' Focus moves to the button before its handler runs, as a click would do.
                    B_Voltar.Focus()

                    B_Voltar_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region

#Region "Tela"

    Private Sub UC_NFe_Destinadas_Manifestacoes_Enviar_Manifestacao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Proteção para não ser executado mais de uma vez
        Static _focusMoved As Boolean = False

        If _focusMoved = True Then

            Exit Sub

        Else

            _focusMoved = True

        End If

        ' Passes focus to the next focusable element after the control, normally its first input.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

#End Region

#Region "Menus"

    Private Sub Menu_Opcoes_Clientes_Click(sender As Object, e As RoutedEventArgs)

        Select Case Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

            Case "MENU_VER_XML_ENVIO"

                ' Reads the XML stored on the event currently selected in the events controller.
                Me.Exibir_Tela_Ver_XML(XML:=CType(_Tela_Pai.Controlador.Controlador_Eventos, JaltaRioClasse_Dados(Of NFe_Destinadas_Notas_Eventos, S9DbContext)).Linha.Xml_Evento)

            Case "MENU_VER_XML_RETORNO"

                Me.Exibir_Tela_Ver_XML(XML:=CType(_Tela_Pai.Controlador.Controlador_Eventos, JaltaRioClasse_Dados(Of NFe_Destinadas_Notas_Eventos, S9DbContext)).Linha.Xml_Retorno)

        End Select

    End Sub

#End Region

#End Region

#Region "Log"

    Private Sub Gravar_Log(ByVal Mensagem_Log As String)

        ' Every entry written from this screen uses the same module, screen and action codes; only
        ' the message text changes.
        Log.Log.Escrever(Log.Enum.Modulo.Fiscal,
                         Log.Enum.Telas.NFe_Destinadas_Manifestacao,
                         Log.Enum.Acao_INTERMEDIARIO.ADICIONANDO_NOVO_ITEM,
                         Mensagem_Log)

    End Sub

#End Region

End Class
