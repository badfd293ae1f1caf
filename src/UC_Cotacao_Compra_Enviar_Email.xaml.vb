' A WPF user control that sends quotation e-mails to a list of suppliers, one supplier at a time.
' The save button (or F2) checks the send permission and that both e-mail configuration orders are
' set, then loads the list into a stack and opens a layout screen for the first supplier. Each
' time that screen reports a saved layout, the e-mail is sent, the quotation is saved, and the
' next supplier's screen opens. When the stack runs out, Enviou is raised. Both controllers are
' reached through Tela_Pai's own parent, so Tela_Pai must be set first.
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Input
Public Class UC_Cotacao_Compra_Enviar_Email : Inherits System.Windows.Controls.UserControl

    Public Event Enviou()
    Public Event Fechou()

    Private _Tela_Pai As UC_Cotacao_Compra_Lancar_Cotacoes

    Private _Lista_Envio_Email As List(Of View_Movimento_Cotacao_Compra_Fornecedores)

    ''' <summary>
    ''' Nothing is cached here: each read goes back through Controlador_Cotacao, so it follows
    ''' whatever controller the parent screen holds at that moment.
    ''' </summary>
    Public ReadOnly Property Controlador() As Classe_Movimento_Cotacao_Compra_Enviar_Email
        Get
            Controlador = Controlador_Cotacao.Controlador_Email
        End Get
    End Property

    Public ReadOnly Property Controlador_Cotacao() As Classe_Movimento_Cotacao_Compra
        Get
            ' This climbs two levels of parent screens, so it fails with a NullReferenceException
            ' if either level is Nothing.
            Controlador_Cotacao = Tela_Pai.Tela_Pai.Controlador_Cotacao
        End Get
    End Property

    Public Property Tela_Pai() As UC_Cotacao_Compra_Lancar_Cotacoes
        Get
            Tela_Pai = _Tela_Pai
        End Get
        Set(value As UC_Cotacao_Compra_Lancar_Cotacoes)
            _Tela_Pai = value
        End Set
    End Property


    Public Sub New(ByVal TP As UC_Cotacao_Compra_Lancar_Cotacoes, ByVal Lista_Envio_Email As List(Of View_Movimento_Cotacao_Compra_Fornecedores))

        ' Isso chama as configurações feitas no InItialize.. não apague 
        Me.InitializeComponent()

        Tela_Pai = TP

        _Lista_Envio_Email = Lista_Envio_Email

    End Sub

    Private Sub UC_Cotacao_Compra_Enviar_Email_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Handled is set before the Select and cleared only for other keys, so F2 and Escape are
        ' consumed even when their button is disabled.
        e.Handled = True
        Select Case e.Key

            Case Key.F2
                If B_Gravar.IsEnabled Then
                    Call B_Gravar_Click()
                End If

            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    Call B_Voltar_Click()
                End If


            Case Else
                e.Handled = False

        End Select
    End Sub


    Private Sub B_Gravar_Click() Handles B_Gravar.Click

        Limpa_Mensagens_Erro(Me)

        If Not Me.Controlador.Permissoes.PERMITE_ENVIAR_EMAIL Then
            Dim Msg_Permissao As String = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar e-mail."
            Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Msg_Permissao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If


        ' A zero order means no layout was chosen. The dialog returns focus to the combo, and the
        ' combo also keeps the message as its error text.
        If Controlador.Ordem_Configuracao_Email_Layout = 0 Then
            Dim Msg As String = "O campo 'Layout de E-mail' deve ser preenchido. Favor Corrigir."
            Call Dialogo.Exibir(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Me.Combo_Config_Layout, Nothing, "", TextAlignment.Center, False, True, False)
            Combo_Config_Layout.Mensagem_Erro = Msg
            Exit Sub
        End If

        If Controlador.Ordem_Configuracao_Email = 0 Then
            Dim Msg As String = "O campo 'Config. de E-mail' deve ser preenchido. Favor Corrigir."
            Call Dialogo.Exibir(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Me.Combo_Config_Email, Nothing, "", TextAlignment.Center, False, True, False)
            Combo_Config_Email.Mensagem_Erro = Msg
            Exit Sub
        End If


        ' The Stack constructor pushes the list items in order, so Pop returns them in reverse.
        ' For a list [A, B, C], the screens open for C, then B, then A.
        Dim Itens As New Stack(Of S9_Classe_Dados.View_Movimento_Cotacao_Compra_Fornecedores)(_Lista_Envio_Email)

        Exibir_Tela_Enviar_Email(Itens)

    End Sub

    Private Sub Exibir_Tela_Enviar_Email(ByVal Itens As Stack(Of View_Movimento_Cotacao_Compra_Fornecedores))

        Dim Item As View_Movimento_Cotacao_Compra_Fornecedores

        ' Stack.Pop throws InvalidOperationException when the stack is empty, so an empty list
        ' fails here.
        Item = Itens.Pop()

        Dim Tela As New Tela_Configuracao_Layout_Email

        Tela.Controlador.Permissoes = Me.Controlador.Permissoes
        Tela.Controlador.Acha1(Controlador.Ordem_Configuracao_Email_Layout)

        Tela.Editar_Layout(Enumerador.Tipo_Tela_Email.Cotacao_Compra, Controlador.Ordem_Configuracao_Email_Layout)
        Tela.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Em_Si, False, True, False, True, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)

        AddHandler Tela.Gravar_Layout,
         Sub(Texto_E_Mail As Configuracoes_Email_Layout, Tela_Filha As Boolean)
             ' Item is captured per screen, so each layout screen sends to its own supplier even
             ' though Controlador is shared.
             Controlador.Ordem_Fornecedor = Item.Ordem_Fornecedor

             Dim Msg_Erro As String = ""

             ' An exception only records its message. The checks below then show it and stop the
             ' chain, leaving the remaining suppliers unsent.
             Try
                 Call Controlador.Enviar_Email()

                 Controlador_Cotacao.Gravar()
             Catch ex As Exception
                 Msg_Erro = ex.Message
             End Try

             If Texto_E_Mail Is Nothing Then
                 Dim Msg As String = "Envio de e-mail cancelado."
                 Call Dialogo.Exibir(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
             ElseIf Not String.IsNullOrEmpty(Msg_Erro) Then
                 Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Msg_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
             ElseIf Itens.Count > 0 Then
                 ' The next screen opens only from inside this handler, so suppliers are handled
                 ' strictly one after another and all share the same shrinking stack.
                 Exibir_Tela_Enviar_Email(Itens)
             Else
                 ' This is reached only after the last supplier's send succeeds, so Enviou fires
                 ' once per batch.
                 RaiseEvent Enviou()
                 Tela_Pai.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
             End If
         End Sub

        ' Closing the layout screen ends the whole batch: the remaining suppliers are skipped and
        ' Enviou is not raised.
        AddHandler Tela.Fechou_Tela,
            Sub()
                Dim Msg As String = "Envio de e-mail cancelado."
                Call Dialogo.Exibir(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.PEQUENO, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
            End Sub

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' This only raises the event; the hosting code decides how to close the control.
        RaiseEvent Fechou()
    End Sub

End Class
