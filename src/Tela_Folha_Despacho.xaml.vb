' Screen for printing a dispatch sheet for one movement row, normally or with the Argox option.
' The constructor builds the report controller from that row and binds it as DataContext. The F2
' and Escape keys call the same handlers as the Print and Back buttons. Imprimir shows a wait
' indicator, runs the controller's print, then hides the indicator and shows a dialog with success
' or the error text. Tela_Pai must be set before Loaded and Back run, since both read it.
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Public Class Tela_Folha_Despacho

    Public Property Controlador As S9_Classes.Classe_Folha_De_Despacho_Relatorio
    Public Property Tela_Pai As ITela_Movimento
    Private Tela_Espera As New S9_Funcoes.Espera_Circular

    Sub New(Linha As S9_Classe_Dados.View_Cli_For_Movimento)
        InitializeComponent()
        Controlador = New S9_Classes.Classe_Folha_De_Despacho_Relatorio(Linha)
        DataContext = Controlador
    End Sub

    Private Sub B_Ajuda_Layout_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Layout.MouseUp
        ' Static keeps the popup across clicks, so a new one is made only when none exists or the
        ' previous one is invisible; clicking while it is open does nothing.
        Static Tela_Ajuda As Tela_Ajuda_Layout_Folha_Despacho

        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Invisivel Then
            Tela_Ajuda = New Tela_Ajuda_Layout_Folha_Despacho
            Tela_Ajuda.Mostrar(Me, B_Ajuda_Layout)
        End If
    End Sub

    Private Sub Tela_Folha_Despacho_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Assumed handled up front; the Case Else clears it so other keys keep routing normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                ' Each shortcut runs only when its button is enabled, matching what a mouse click
                ' allows.
                If B_Imprimir.IsEnabled Then
                    B_Imprimir.Focus()
                    B_Imprimir_Click()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Folha_Despacho_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The flag makes this setup run on the first Loaded only, even if Loaded fires again.
        Static Executado As Boolean = False

        If Not Executado Then
            Executado = True

            Combo_Usar.Focus()

            ' A non-empty delivery address on the parent's customer/supplier line selects the
            ' delivery-address type; otherwise the controller's own default type stays.
            If Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Endereco_Entr <> "" Then
                Controlador.Tipo_Entrega = S9_Ambiente.Enumerador.Relatorios.Tipo_Entrega_Folha_Despacho.Endereco_De_Entrega
            End If
        End If
    End Sub

    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click
        Imprimir(B_Imprimir)
    End Sub

    Private Sub B_Imprimir_Argox_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Imprimir_Argox.Click
        Imprimir(B_Imprimir_Argox, True)
    End Sub

    Sub Imprimir(Botao As Object, Optional Argox As Boolean = False)
        Limpa_Mensagens_Erro(Me)
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)
        Try
            Controlador.Imprimir(Argox)
            ' The result dialog is shown only in the callback, after the wait indicator has been
            ' hidden.
            Ocultar_Tela(Tela_Espera, , , , Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Etiquetas Impressas",,, False, "", Tamanhos_Dialogo_Modal.Pequeno,, Botao))
        Catch oErr As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' A Layout field error marks Combo_Layout with the message and passes the combo to the
            ' dialog instead of the clicked button.
            If oErr.Nome_Campo = "Layout" Then
                Botao = Combo_Layout
                Combo_Layout.Mensagem_Erro = oErr.Message
            End If
            Ocultar_Tela(Tela_Espera, , , , Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", oErr.Message,,, False, "", Tamanhos_Dialogo_Modal.Pequeno,, Botao))
        Catch ex As Exception
            Ocultar_Tela(Tela_Espera, , , , Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,, False, "", Tamanhos_Dialogo_Modal.Pequeno,, Botao))
        End Try
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' The screen hides first; then focus goes to the shortcut screen's dispatch-sheet button
        ' if there is one, or else the parent moves to its next control.
        Ocultar_Tela(Me, , , , Sub()
                                   If Tela_Pai.Tela_Atalho Is Nothing Then
                                       Tela_Pai.Mover_Foco_Proximo()
                                   Else
                                       Tela_Pai.Tela_Atalho.B_Folha_Despacho.Focus()
                                   End If
                               End Sub)
    End Sub

End Class
