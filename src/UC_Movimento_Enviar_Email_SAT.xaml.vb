#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Telas.UC_Movimento_Visualiza_Email_Criado

#End Region

Public Class UC_Movimento_Enviar_Email_SAT

#Region "Atributos"

    Private _Permissoes_Email As Classe_Movimento_SAT_Permissoes_Email

    Private _Controlador As Classe_Movimento_Envio_Email_SAT

    Private _Cancelado As Boolean = False

    Private _Container_Raiz As Grid

    Private _Container_Desabilitar As Grid

    Private _Identificacao As Enumerador.Movimento.Identificacao_Documento

    Private _Mensagem_Erro As String = ""

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Classe que gerencia a tela
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Controlador As Classe_Movimento_Envio_Email_SAT
        Get
            Return _Controlador
        End Get
    End Property

    Property Cancelado As Boolean
        Get
            Return _Cancelado
        End Get
        Set(value As Boolean)
            _Cancelado = value
        End Set
    End Property

    Private WithEvents _Tela_Layout_Email As Tela_Configuracao_Layout_Email

    ''' <summary>
    ''' Indica que está sendo emitido uma NFC-e
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NFCe As Boolean
        Get
            ' True only when the document identification is NFCe. This flag is handed to the
            ' result screen.
            Return (_Identificacao = Enumerador.Movimento.Identificacao_Documento.NFCe)
        End Get
    End Property

#End Region

#Region "Construtores"

    Public Sub New(Container_Raiz As Grid,
                   Container_Desabilitar As Grid,
                   Controlador As Classe_Movimento_SAT)

        ' Inicializa os componentes
        InitializeComponent()

        _Container_Raiz = Container_Raiz

        _Container_Desabilitar = Container_Desabilitar

        ' The SAT controller is wrapped in a new e-mail controller. That controller is also the
        ' DataContext, so the screen's bindings resolve against it.
        _Controlador = New Classe_Movimento_Envio_Email_SAT(Controlador)

        ' Contexto de dados
        DataContext = _Controlador

    End Sub

#End Region

#Region "Rotinas"


    ''' <summary>
    ''' Fecha esta tela ao clicar no botão voltar
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' After the 300 ms hide, focus is moved on inside the root container so keyboard focus
        ' does not stay on the removed screen.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            _Container_Raiz.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next))
                                                        End Sub, False)

    End Sub

    ''' <summary>
    ''' Chama as funções associadas com as teclas de atalho da tela
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Indica que o evento foi tratado
        e.Handled = True

        ' Verifica qual tecla foi pressionada
        Select Case e.Key

            ' Se apertou F2, executa a função enviar
            Case Key.F2

                ' The shortcut honours IsEnabled, so it cannot trigger an action the button itself
                ' would refuse.
                If B_Enviar.IsEnabled = True Then

                    ' Focus moves to the button first, as a mouse click would, before the click
                    ' routine runs.
                    B_Enviar.Focus()

                    'Executa o click
                    B_Enviar_Click()

                End If

            Case Key.Escape

                If B_Voltar.IsEnabled = True Then

                    B_Voltar.Focus()

                    'Executa o click
                    B_Voltar_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub


    Private Sub Button_Abre_Contatos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Abre_Contatos.Click

        ' The dialog works on the contact list of the current customer or supplier and shows its
        ' name.
        Dim ContatoDialog As New UC_Movimento_Enviar_Email_Varios_Contatos_Adicionar_Contato(_Container_Raiz, Tela_Em_Si, Controlador.Lista_Contatos_Cli_For, Controlador.Controlador_SAT.Controlador_Movimento.Controlador_Cli_For.Linha.Nome, 1)

        Modulo_Animacoes.Exibir_Tela(ContatoDialog, _Container_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Sub()

                                                                                                          ContatoDialog.B_Confirmar.Focus()

                                                                                                      End Sub)

        ' Handlers are attached after the dialog is shown. Both events are raised later by user
        ' action, so none is missed.
        AddHandler ContatoDialog.Adicionou, Sub(Contatos As ObservableCollection(Of Cli_For_Contatos))

                                                Controlador.Adiciona_Itens(Contatos)

                                                B_Enviar.Focus()

                                            End Sub

        AddHandler ContatoDialog.Fechou, Sub()

                                             Button_Abre_Contatos.Focus()

                                         End Sub

    End Sub

    ''' <summary>
    ''' Prepara envio
    ''' </summary>
    Private Sub B_Enviar_Click() Handles B_Enviar.Click

        Iniciar_Envio_Email()

    End Sub

    ''' <summary>
    ''' Saving a layout in the layout dialog feeds it straight into the send preparation. Tela_Filha
    ''' is passed through unchanged.
    ''' </summary>
    Private Sub Tela_Edicao_Layout_Gravou_Layout(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean) Handles _Tela_Layout_Email.Gravar_Layout

        Me.Preparar_Envio_EmailSync(Layout, Tela_Filha)

    End Sub

    Private Sub B_Adicionar_Layout_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Layout_Email.Click

        '' Instancia a nova tela
        Dim LayoutDialog As New Tela_Configuracao_Layout_Email

        ' Verifica se o item já está cadastrado
        If Controlador.Ordem_Configuracao_Email_Layout = 0 Then

            ' Exibe a tela
            LayoutDialog.Exibir_Sem_Tela_Busca(_Container_Raiz, Tela_Em_Si, True, False, True, True, 1)

            '' Edita o layout de impressão
            LayoutDialog.Editar_Layout(Enumerador.Tipo_Tela_Email.SAT, 0)

            ' Voltar on the layout dialog goes back to this panel, as on the NF-e panel.
            AddHandler LayoutDialog.B_Voltar.Click, Sub() LayoutDialog.Efetuar_Voltar()

            ' Seta o evento associado ao click do botão gravar da tela
            AddHandler LayoutDialog.Gravar_Layout, AddressOf Tela_Edicao_Layout_Gravou_Layout

        Else

            '' Exibe a tela
            LayoutDialog.Exibir_Sem_Tela_Busca(_Container_Raiz, Tela_Em_Si, False, False, True, True, 1)

            ' Edita o layout de impressão
            LayoutDialog.Editar_Layout(Enumerador.Tipo_Tela_Email.SAT, Controlador.Ordem_Configuracao_Email_Layout)

            ' The same for an existing layout.
            AddHandler LayoutDialog.B_Voltar.Click, Sub() LayoutDialog.Efetuar_Voltar()

            ' Seta o evento associado ao click do botão gravar da tela
            AddHandler LayoutDialog.Gravar_Layout, AddressOf Tela_Edicao_Layout_Gravou_Layout

        End If

        ' Whatever happens in the dialog, closing it returns focus to the layout combo.
        AddHandler LayoutDialog.Fechou_Tela, Sub()

                                                 Combo_Config_Layout.Focus()

                                             End Sub

    End Sub

    ''' <summary>
    ''' Ordem 0 means no server is selected. The dialog then opens to create one; otherwise it edits
    ''' the selected server.
    ''' </summary>
    Private Sub B_Adicionar_Servidor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Servidor.Click

        '' Instancia a nova tela
        Dim ServidorDialog As New Tela_Configuracoes_Email

        ' Adiciona uma linha
        ServidorDialog.Controlador.Nova_Linha()

        ' Verifica se o item já está cadastrado
        If Controlador.Ordem_Configuracao_Email = 0 Then

            ' Exibe a tela
            ServidorDialog.Exibir_Sem_Tela_Busca(_Container_Raiz, Tela_Em_Si, True, False, True, True, 1)

            AddHandler ServidorDialog.B_Voltar.Click, Sub()

                                                      End Sub

            ' Seta o evento associado ao click do botão gravar da tela
            AddHandler ServidorDialog.Gravar_Servidor, Sub(Ordem)

                                                           ' After a save the user is taken to Enviar, ready to
                                                           ' send with the new server.
                                                           Me.B_Enviar.Focus()

                                                       End Sub

        Else

            '' Exibe a tela
            ServidorDialog.Exibir_Sem_Tela_Busca(_Container_Raiz, Tela_Em_Si, False, False, True, True, 1)

            ' Edita o servidor de e-mail
            ServidorDialog.Editar(Controlador.Ordem_Configuracao_Email, True, 0, True)

            AddHandler ServidorDialog.B_Voltar.Click, Sub()

                                                      End Sub

            ' Seta o evento associado ao click do botão gravar da tela
            AddHandler ServidorDialog.Gravar_Servidor, Sub(Ordem)

                                                           Me.B_Enviar.Focus()

                                                       End Sub

        End If

        ' Closing the server dialog returns focus to the server combo.
        AddHandler ServidorDialog.Fechou_Tela, Sub()

                                                   Combo_Config_Email.Focus()

                                               End Sub

    End Sub

    Private Sub UC_Movimento_Enviar_Email_Varios_Contatos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static locals in an instance method are kept per instance, so this setup runs on the
        ' first Loaded only. Later Loaded events, raised each time the control is put back into
        ' the tree, leave focus and button visibility as they are.
        Static _loadedOnce As Boolean

        ' Se já foi carregada, sai fora
        If _loadedOnce Then Exit Sub

        ' Seta que a tela já foi carregada
        _loadedOnce = True

        ' Pula o foco
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

        '' Se estiver trabalhando com o fiscal ativo, vamos restringir funções para evitar erros
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then

            ' Retira o botão de adicionar layout de impressão
            B_Adicionar_Layout_Email.Visibility = Windows.Visibility.Collapsed

            ' Retira o botão de adicionar servidor de email
            B_Adicionar_Servidor.Visibility = Windows.Visibility.Collapsed

            ' With contacts hidden, recipients can only be typed into the address box.
            Button_Abre_Contatos.Visibility = Windows.Visibility.Collapsed

        End If

    End Sub


    ''' <summary>
    ''' Async Sub wrapper so the layout-saved event, which needs a Sub, can start the awaited
    ''' preparation. Exceptions after the await reach the dispatcher, not the event raiser.
    ''' </summary>
    Private Async Sub Preparar_Envio_EmailSync(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean)

        Await Preparar_Envio_Email(Layout, Tela_Filha)

    End Sub

    Private Async Function Preparar_Envio_Email(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean) As Task

        ' Manda preparar o envio do e-mail
        Await Controlador.Preparar_Envio_Email(Layout,
                                                _Container_Raiz,
                                                Tela_Em_Si,
                                                Tela_Filha)


        ' Focus returns to the address box only when preparation left a link set.
        If Not Controlador.Link_Email = Nothing Then

            Text_Emails.Focus()

        End If

    End Function

#Region "Envio"

    ''' <summary>
    ''' Order matters: the waiting overlay is shown before the await and hidden after it. The result
    ''' is then read from the controller in three ways: sent, cancelled by the user, or not sent.
    ''' </summary>
    Private Async Sub Iniciar_Envio_Email()

        ' Habilita a tela de aguarde
        Dialogo_Aguardar.Exibir_Aguardar(_Container_Raiz,
                                         Me.Tela_Em_Si)

        ' MANDA ENVIAR O EMAIL
        Await Enviar_Email()

        ' Oculta a tela de aguarde
        Dialogo_Aguardar.Ocultar_Aguarde()

        ' On success the result screen gets the address box and list, so it can decide whether the
        ' user may still change recipients.
        If Controlador.Enviou Then

            ' Envio existo, exibe a mensagem:
            Dim _Resposta_SAT As New UC_SAT_Enviou_Email(Controlador.Controlador_SAT,
                                                         Me.Text_Emails,
                                                         Me.Controlador.Lista_Emails,
                                                         Me.Controlador.Enviou,
                                                         Me.NFCe,
                                                         Me._Container_Raiz,
                                                         Me.Tela_Em_Si)

            ' Exibe a tela
            Modulo_Animacoes.Exibir_Tela(Me._Container_Raiz, Me.Tela_Em_Si, _Resposta_SAT)

            ' The result screen reports through Pode_Modificar whether editing stays allowed. That
            ' value picks the focus target before this screen is hidden.
            AddHandler _Resposta_SAT.Fechou_Tela, Sub(Pode_Modificar)

                                                       Controlador.Pode_Modificar = Pode_Modificar

                                                       If Controlador.Pode_Modificar Then

                                                           Text_Emails.Focus()

                                                       Else

                                                           B_Voltar.Focus()

                                                       End If

                                                       ' Fecha a tela
                                                       Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()

                                                                                                       End Sub)

                                                   End Sub

        Else

            '' Verifica se cancelou
            If Controlador.Foi_Cancelado Then

                ' arrumar a mensagem:
                _Controlador.Controlador_SAT.Mensagem = "Envio de e-mail cancelado."

                ' Exibe resposta
                Dialogo.Exibir(Me._Container_Raiz,
                                Me.Tela_Em_Si,
                               "Atenção",
                               "Envio de e-mail cancelado.",
                               Botao_Destaque:=B_Enviar)

                ' não aconteceu nada
                Controlador.Pode_Modificar = False

                B_Voltar.Focus()

            Else

                ' Houve erro?
                If Not Controlador.Controlador_SAT.Retorno_SAT.houveErro Then

                    ' Não houve erro, mas não chegou a enviar o e-mail por outro motivo:
                    '' Exibe resposta
                    Dialogo.Exibir(Me._Container_Raiz,
                                   Me.Tela_Em_Si,
                                   "Atenção",
                                   Controlador.Mensagem_Erro,
                                   Botao_Destaque:=B_Enviar)

                    Controlador.Pode_Modificar = False

                    B_Voltar.Focus()


                Else

                    ' Envio_NFCeSat existo, exibe a mensagem:
                    Dim _Resposta_SAT As New UC_SAT_Enviou_Email(Controlador.Controlador_SAT,
                                                                 Me.Text_Emails,
                                                                 Me.Controlador.Lista_Emails,
                                                                 Me.Controlador.Enviou,
                                                                 Me.NFCe,
                                                                 Me._Container_Raiz,
                                                                 Me.Tela_Em_Si)

                    ' Exibe a tela
                    Modulo_Animacoes.Exibir_Tela(Me._Container_Raiz, Me.Tela_Em_Si, _Resposta_SAT)

                    AddHandler _Resposta_SAT.Fechou_Tela, Sub(Pode_Modificar)

                                                               Controlador.Pode_Modificar = Pode_Modificar

                                                               If Controlador.Pode_Modificar Then

                                                                   Text_Emails.Focus()

                                                               Else

                                                                   B_Voltar.Focus()

                                                               End If

                                                               ' Fecha a tela
                                                               Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()

                                                                                                               End Sub)

                                                           End Sub

                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' The root container and this screen are passed so the controller can show its own dialogs
    ''' over this screen while sending.
    ''' </summary>
    Private Async Function Enviar_Email() As Task

        ' Manda enviar o e-mail
        Await Controlador.Enviar_Email(_Container_Raiz, Tela_Em_Si)

    End Function

#End Region

#End Region

End Class
