' Screen that takes filter input and hands the work to the Controlador object, reacting to its
' Pesquisa_Concluida event. Button clicks and keyboard shortcuts go to the controller or to local
' handlers. Errors show in a modal Dialogo anchored to the screen. _Tela_Espera and _ajudaPopup
' are state shared across the handlers: the wait overlay is hidden when a search completes, and
' the help popup is reused while it stays open.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Relatorios
Imports S9_Utilitarios_Dados
Partial Public Class FluxoCaixaFuturoScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Because the field is WithEvents, assigning a new controller moves the Pesquisa_Concluida
    ''' handler from the old object to the new one.
    ''' </summary>
    Public WithEvents Controlador As IClasse_Fluxo_Caixa_Relatorio

    ''' <summary>
    ''' Wait overlay that Controlador_Pesquisa_Concluida hides before any error dialog appears.
    ''' </summary>
    Private _Tela_Espera As Espera_Circular

    Private _Tela_Origem As Enumerador.Relatorios.Tela_De_Origem_Relatorio

    '------------------------------------------------------------------------------
    ' Propriedades
    '------------------------------------------------------------------------------
    Public Shared ReadOnly FuturoProperty As DependencyProperty = DependencyProperty.Register("Futuro", GetType(Boolean), GetType(FluxoCaixaFuturoScreen), New FrameworkPropertyMetadata(False))
    ''' <summary>
    ''' Backed by a dependency property with default False, so XAML bindings and styles can set it;
    ''' WPF sets such values without calling this wrapper, so keep it to GetValue/SetValue only.
    ''' </summary>
    Public Property Futuro As Boolean
        Get
            Return DirectCast(GetValue(FuturoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(FuturoProperty, value)
        End Set
    End Property
    '------------------------------------------------------------------------------
    ' Eventos
    '------------------------------------------------------------------------------
    Private Sub Tela_Rel_Fluxo_Caixa_Futuro_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Puts the keyboard in the first filter field as soon as the screen loads.
        Text_Filial.Focus()
    End Sub

    '------------------------------------------------------------------------------
    ' Abertura das Telas de Busca de Para o Sistema
    '------------------------------------------------------------------------------
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa
        ' The controller's Detalhe_Filial runs the branch search, given the current Text_Filial
        ' text and the Dtp_Inicio and Text_Filial controls.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Dtp_Inicio, , Text_Filial.Text, , , , , , , , Text_Filial)
    End Sub

    '------------------------------------------------------------------------------
    ' Saldo Inicial
    '------------------------------------------------------------------------------

    Private Sub Btn_Pesquisa_Saldo_Inicial_Click(sender As Object, e As RoutedEventArgs) Handles Btn_Pesquisa_Saldo_Inicial.Click
        Try
            ' Only exceptions thrown synchronously by Pesquisa_Saldo reach this Catch; failures
            ' the controller reports through Pesquisa_Concluida are shown by that handler instead.
            Controlador.Pesquisa_Saldo()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro ao buscar saldo", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Btn_Pesquisa_Saldo_Inicial)

        End Try
    End Sub


    '------------------------------------------------------------------------------
    ' Keydown
    '------------------------------------------------------------------------------

    Private Sub Tela_Rel_Fluxo_Caixa_Futuro_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Ctrl+P and Escape stay handled even when nothing runs. Only other keys pass on, through Case
        ' Else.
        e.Handled = True
        ' Tested as a bitmask, so Ctrl+Shift also counts: (Control Or Shift) And Control equals
        ' Control.
        Dim CTRL As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If CTRL = True Then
                    If btnImprimir.IsEnabled = True Then
                        ' Calls the print button's own click handler, and only while the button is
                        ' enabled, so the shortcut keeps the button's disabled state.
                        btnImprimir_Click(btnImprimir, New RoutedEventArgs())
                    End If
                Else
                    ' P without Ctrl is released so it can still be typed into the focused field.
                    e.Handled = False
                End If
            Case Key.Escape
                If Me.Botoes_Controle_Tela.IsEnabled = True Then
                    ' Escape closes the screen only while the control buttons are enabled;
                    ' otherwise the key is swallowed and nothing happens.
                    Me.Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Handling the tunnelling preview event stops double-clicks from reaching the control
        ' buttons and anything inside them.
        e.Handled = True
    End Sub

    '
    '  Imprimir relatório
    '

    Private Async Sub Imprimir()

        Try

            Dim Item_Selecionado As Object = Me.cbo_Tipo.SelectedItem

            Dim Relatorio As New Rel_Cre_Cli_Fluxo_Caixa_Futuro

        Catch ex As Validacao.Campo_Obrigatorio_Branco

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Me, )

        Catch ex As Validacao.Campo_Incorreto

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Me, )

        Catch ex As Validacao.Campo_Corporate

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Me, )

        Catch ex As Exception

            ' Any exception other than the three validation types gets the "Erro" title instead of
            ' "Atenção".
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Me, )

        End Try

    End Sub

    '------------------------------------------------------------------------------
    ' Eventos do controlador
    '------------------------------------------------------------------------------

    Private Sub Controlador_Pesquisa_Concluida(ex As Exception) Handles Controlador.Pesquisa_Concluida

        ' The dialog is opened from the callback given to Ocultar_Tela, so it appears after the
        ' wait overlay is hidden; when ex is Nothing the search succeeded and no dialog is shown.
        Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub()
                                                     If ex IsNot Nothing Then
                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , btnImprimir)
                                                     End If
                                                 End Sub)


    End Sub

    ''' <summary>
    ''' Last help popup opened, kept so repeated clicks can check whether it is still open.
    ''' </summary>
    Private _ajudaPopup As UC_Ajuda_Rel_Caixa_Futuro

    Private Sub B_Ajuda_Rel_Fluxo_Caixa_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Rel_Fluxo_Caixa.Click
        ' A new popup is created only when none exists or the previous one is closed; a second
        ' click while it is open does nothing.
        If _ajudaPopup Is Nothing OrElse _ajudaPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaPopup = New UC_Ajuda_Rel_Caixa_Futuro
            _ajudaPopup.Mostrar(Me, B_Ajuda_Rel_Fluxo_Caixa)
        End If
    End Sub

    Private Sub Dtp_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Fim.Data_Selecionada_Changed
        ' A new end date clears any error left on Dtp_Inicio; its warning is cleared only when an
        ' error was present.
        If String.IsNullOrEmpty(Dtp_Inicio.Mensagem_Erro) = False Then
            Dtp_Inicio.Mensagem_Erro = ""
            Dtp_Inicio.Mensagem_Atencao = ""
        End If
    End Sub

End Class
