' A WPF report screen for own-fleet freights. The lookup icon on Text_Frete_Proprio opens a
' simple-search screen, and the row the user picks is copied into Controlador.Detalhe_Frete. The
' print button or Ctrl+P asks the controller to search. When the controller raises
' Relatorio_Pesquisa_Concluida, a wait indicator is shown and the report opens with the
' controller's list, the report type chosen in cbo_Tipo_Frete and the current branch's small logo.
' The controller is the DataContext, so the XAML bindings and this code share its state.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Frete_Proprio
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Reassigned on every lookup click. Because the field is WithEvents, each assignment unhooks
    ''' the old instance and hooks the new one, so Terminou_Pesquisa is handled only for the latest
    ''' search screen.
    ''' </summary>
    Private WithEvents _Cad_Frete As Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete)
    ''' <summary>
    ''' Declared WithEvents so the completion event reaches Controlador_Pesquisa_Concluida. It is
    ''' created with the field initializer, so it already exists when the constructor makes it the
    ''' DataContext.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Frete_Proprio_Relatorio
    ''' <summary>
    ''' One wait indicator instance is reused for every print.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


#Region "   Metodos    "

    ''' <summary>
    ''' Has no parameters, so Tela_Rel_Frete_KeyDown can call it directly for Ctrl+P as well as
    ''' through the Click handler.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Try

            ' Only starts the search here. The report itself is opened by the handler of the
            ' controller's completion event.
            Controlador.Pesquisar_Frete()

            ' Reached only when Pesquisar_Frete returns without throwing. A failing search skips
            ' the log and shows the error dialog instead.
            Dim Log As String = "Imprimiu relatório"
            Call S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Cad, S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Rel_Frete, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir_Relatorio, Log)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub JaltaRioTextBox1_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Frete_Proprio.Clicou_Lupa

        '****Instanciando Propriedades
        Dim Controle_Frete As New UC_Frete_Busca_Filtro_Transporte_Proprio

        ' The filter control is used only to search here, so its save and clear buttons are
        ' hidden.
        Controle_Frete.B_Gravar.Visibility = Windows.Visibility.Collapsed
        Controle_Frete.B_Limpar.Visibility = Windows.Visibility.Collapsed

        ' A fresh search screen is built on every click, with its title, a recent-access label and
        ' this filter control.
        _Cad_Frete = New Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete)("Fretes Próprios - Busca", {"Busca_Simples_Frete"}, "", "", "Nome", Controle_Frete, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, Nothing, Nothing, Nothing, "", Nothing)

        '****Abrindo a tela de seleção
        _Cad_Frete.Controlador.Controlador_Frete_Filtro.Limpar_Propriedades()
        ' Opens the selection with the current text of Text_Frete_Proprio as the starting search
        ' value, inside Tela_Raiz.
        _Cad_Frete.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, cboEstados, Text_Frete_Proprio.Text, New Thickness(10, 10, 10, 10), Text_Frete_Proprio, False, True, True, True, True)

        '***Adicionar evento de redimensionamento
        Dim Tela_Selecao_Instanciada As Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete) =
            CType((From telas As UIElement In Me.Tela_Raiz.Children
                   Where telas.GetType = GetType(Tela_Busca_Simples(Of S9DbContext,
                                                                       Frete,
                                                                       View_Frete_Proprio_Busca,
                                                                       Classe_Frete_Transporte_Proprio,
                                                                       UC_Tela_Frete))
                   Select telas).FirstOrDefault, Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete))


        ' The query compares exact runtime types among Tela_Raiz's children, so a subclass would
        ' not match. It yields Nothing when Abrir_Selecao added no such child, and then no resize
        ' handlers are attached.
        If Tela_Selecao_Instanciada IsNot Nothing Then

            ' Captured locally so both lambdas below use the same window and element.
            Dim Janela As Window = Janela_Responsavel
            Dim Elemento_Animado As FrameworkElement = Me
            ' While the search screen is shown, this screen grows to 888 x 512. When the
            ' search screen unloads, it shrinks back to Tela_Raiz.MinWidth/MinHeight. The host
            ' window is resized only when it is a JaltaRioJanela_Host.
            Dim Altura_Orig As Decimal = 512
            Dim Largura_Orig As Decimal = 888

            ' Handlers go onto the new instance each time, so they do not pile up across clicks.
            ' On unload, both dimensions animate from their current actual size back to
            ' Tela_Raiz's minimums, and the completion callbacks pin the final values.
            AddHandler Tela_Selecao_Instanciada.Unloaded, Sub()
                                                              Modulo_Animacoes.Animar_Altura(Elemento_Animado, CInt(Elemento_Animado.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Elemento_Animado.Height = Me.Tela_Raiz.MinHeight, True)
                                                              Modulo_Animacoes.Animar_Largura(Elemento_Animado, CInt(Elemento_Animado.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Elemento_Animado.Width = Me.Tela_Raiz.MinWidth, True)
                                                          End Sub
            ' On load, height and width animate from the current actual size to 512 and 888. Each
            ' completion callback then sets the final value explicitly and, for a host window,
            ' sizes the window too.
            AddHandler Tela_Selecao_Instanciada.Loaded, Sub()
                                                            Modulo_Animacoes.Animar_Altura(Elemento_Animado, CInt(Elemento_Animado.ActualHeight), CInt(Altura_Orig), Nothing, 100, 0,
                                                                                           Sub()
                                                                                               Elemento_Animado.Height = CDbl(Altura_Orig)
                                                                                               If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                   Janela.Width = CDbl(Largura_Orig)
                                                                                               End If
                                                                                           End Sub, False)
                                                            Modulo_Animacoes.Animar_Largura(Elemento_Animado, CInt(Elemento_Animado.ActualWidth), CInt(Largura_Orig), Nothing, 100, 0,
                                                                                            Sub()
                                                                                                Elemento_Animado.Width = CDbl(Largura_Orig)
                                                                                                If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                    Janela.Height = CDbl(Altura_Orig)
                                                                                                End If
                                                                                            End Sub, False)
                                                        End Sub

        End If


    End Sub

    ''' <summary>
    ''' A cancelled search, or one that returns nothing, leaves the previously chosen freight
    ''' untouched.
    ''' </summary>
    Private Sub _Cad_Frete_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As View_Frete_Proprio_Busca) Handles _Cad_Frete.Terminou_Pesquisa

        If Cancelado Then Return

        If Entidade_Selecionada Is Nothing Then Return

        ' The three assignments below happen while Desabilita_Buscas is True. The flag is set back
        ' to False only after they complete.
        Controlador.Detalhe_Frete.Desabilita_Buscas = True

        ' Ordem goes to Valor_Salvar, Codigo to Valor_Chave and Nome to Valor_Detalhe.
        Controlador.Detalhe_Frete.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Frete.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Frete.Valor_Detalhe = Entidade_Selecionada.Nome

        Controlador.Detalhe_Frete.Desabilita_Buscas = False

    End Sub

    Private Sub Tela_Rel_Frete_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front. Every branch that does not act sets it back to False, so other
        ' keys keep routing normally.
        e.Handled = True
        ' A bitwise mask test, so Ctrl+Shift+P also counts as Ctrl pressed.
        Dim Ctrl_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl_Pressionado Then
                    ' Honors IsEnabled, so the shortcut cannot print while the button is disabled.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes the screen through the control-buttons component and stays
                ' handled.
                Me.Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Frete_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method persists per instance across calls. Focus is
        ' therefore set only on the first Loaded, even if the screen is loaded again.
        Static Jah_Executou As Boolean = False
        If Jah_Executou Then Return
        Jah_Executou = True

        '****Setando o Foco
        Me.Text_Frete_Proprio.Focus()
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Relatorio_Pesquisa_Concluida

        ' Marked handled before branching, on both the error path and the success path.
        e.Handled = True

        If e.Exception IsNot Nothing Then
            ' On a failed search, shows the exception message. The callback passed to the dialog
            ' moves focus to the next element.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Return
        End If

        ' Shows the wait indicator in Tela_Raiz and then runs the async callback below.
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Me.Tela_Raiz, Me.Tela_Em_Si, False, 100, 0, True,
                                     Async Sub()
                                         ' The branch logo is read on a thread-pool thread.
                                         ' BeginInvoke then moves back to the UI thread, because
                                         ' the combo, the button and the report must be touched on
                                         ' the dispatcher thread.
                                         Await Task.Run(Sub()
                                                            Dim Logo As String = ""
                                                            Logo = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
                                                            Me.Dispatcher.BeginInvoke(Sub()
                                                                                          ' Hands btnImprimir to Relatorio.Retorno_Foco before
                                                                                          ' the report opens.
                                                                                          Relatorio.Retorno_Foco = Me.btnImprimir
                                                                                          ' The combo's selected Enum_Combo Valor, converted
                                                                                          ' to a string, chooses the report. It is opened with
                                                                                          ' the list the controller filled during the search.
                                                                                          Me.Controlador.Abrir_Relatorios(CStr(CType(Me.cbo_Tipo_Frete.SelectedItem, JaltaRio_Funcoes.Enum_Combo).Valor), Me.Controlador.Lista, Logo)
                                                                                      End Sub)
                                                        End Sub)
                                     End Sub, Nothing, True, Nothing)

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Acoplar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        ' Runs before the screen is docked, through the Antes_Acoplar event.
        Dim Janela As Window = Janela_Responsavel
        ' When docked in a JaltaRioJanela_Host, the window cannot be resized by the user; its
        ' size is driven only by the animations above.
        If TypeOf Janela Is JaltaRioJanela_Host Then
            Janela.ResizeMode = Windows.ResizeMode.NoResize
        End If
    End Sub

#End Region

#Region "   Inicializadores    "

    Public Sub New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Makes the XAML bindings resolve against the same controller instance this code reads and
        ' writes.
        Me.DataContext = Controlador
        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

#End Region

End Class
