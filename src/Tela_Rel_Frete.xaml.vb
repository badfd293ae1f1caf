' Freight report screen: the user picks a carrier through a lookup, and printing asks the report
' controller, which is also the data context, to run its search. The controller answers through
' its search-completed event. On success a circular wait overlay is shown, the branch's small logo
' path is read on a worker thread, and the report is opened on the UI thread with the selected
' freight type, the controller's list and that logo. While the carrier lookup is open the screen
' is enlarged, and it shrinks back to the root's minimum size when the lookup unloads or a search
' finishes.
Option Infer On
Imports System.ComponentModel
Imports System.Windows
Imports JaltaRioControls
Imports S9_Recursos.ResourceFinder
Imports System.Windows.Threading
Imports S9_Classes
Imports S9_Classes.Analise_Financeira
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados
Imports S9_Excecao
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Ambiente
Imports System.ComponentModel.DataAnnotations


Public Class Tela_Rel_Frete
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler below is attached to whatever search
    ''' screen is assigned to this field.
    ''' </summary>
    Dim WithEvents _Pesquisa_Frete As Tela_Busca_Simples(Of _
        S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)
    ''' <summary>
    ''' Report controller shared by bindings and code; its Relatorio_Pesquisa_Concluida event is
    ''' where the report is actually opened.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Frete_Relatorio
    ''' <summary>
    ''' One wait overlay instance, reused for every print.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

#Region "IPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region
#Region "Estruturas"
#End Region

    Public Sub New()
        InitializeComponent()
        ' Set after InitializeComponent so XAML bindings resolve against the controller.
        DataContext = Controlador
    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Printing only starts the search; the report is opened later from
        ' Controlador_Pesquisa_Concluida, and the log entry is written once Pesquisar_Frete
        ' returns without throwing.
        Try
            Controlador.Pesquisar_Frete()

            Dim Titulo_LOG As String
            Titulo_LOG = "Imprimiu relatório"
            Log.Log.Escrever(Log.Enum.Modulo.Cadastros, Log.Enum.Telas.Frete, Log.Enum.Acao_INTERMEDIARIO.Imprimir,
                         Titulo_LOG)
        Catch ex As Exception
            ' A synchronous exception is shown in a dialog over the root, and in that case no log
            ' entry is written.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message)
        End Try
    End Sub

    Private Sub JaltaRioTextBox1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Transportadora.Clicou_Lupa
        ' Opens the carrier lookup, passing the box's current text and a filter that keeps only
        ' active records whose Tipo_Transporte is "T".
        Controlador.Detalhe_Frete.Selecionar(Tela_Raiz, Tela_Em_Si, "Transportadora - Busca", Text_Transportadora, Nothing,
                                             Text_Transportadora.Text, Nothing,
                                             Function(A) A.Tipo_Transporte = "T" And A.Inativo = False,
                                             Nothing, "", Nothing, Nothing, New Thickness(30, 30, 30, 30))
        ' Looks for the lookup among the root's children by exact type, so only
        ' Tela_Busca_Basicos(Of Frete, Frete) itself matches and not a subclass; if none is found,
        ' no resize handlers are attached.
        Dim resultado As Tela_Busca_Basicos(Of Frete, Frete) = Tela_Raiz.Children.Cast(Of UIElement).Select(Function(telas) telas).Where(Function(telas) telas.GetType() _
                                                     Is GetType(Tela_Busca_Basicos(Of Frete, Frete))).Select(Function(telas) telas).FirstOrDefault
        If resultado IsNot Nothing Then

            ' Captured into locals so the handlers, which run later, use these references.
            Dim OwnerWindow = Janela_Responsavel
            Dim Target As FrameworkElement = Me

            Dim TargetHeight, TargetWidth As Decimal
            ' Fixed content size plus the lookup's padding; for example, with padding of 30 on
            ' every side the height is 392+60=452 and the width is 508+60=568.
            TargetHeight = 392 + (resultado.Padding.Top + resultado.Padding.Bottom)
            TargetWidth = 508 + (resultado.Padding.Right + resultado.Padding.Left)

            ' On unload both dimensions animate from their actual size back to the root's minimum,
            ' and the completion callback assigns the final value explicitly so the size holds
            ' once the animation ends.
            AddHandler resultado.Unloaded, Sub()
                                               Animar_Altura(Target, Target.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub()
                                                                                                                                   Target.Height = Tela_Raiz.MinHeight
                                                                                                                               End Sub, True)
                                               Animar_Largura(Target, Target.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub()
                                                                                                                                  Target.Width = Tela_Raiz.MinWidth
                                                                                                                              End Sub, True)
                                           End Sub
            ' When the lookup opens, the screen grows to the target size. The owner window is
            ' resized only when it is a JaltaRioJanela_Host.
            AddHandler resultado.Loaded, Sub()
                                             Animar_Altura(Target, Target.ActualHeight, TargetHeight, Nothing, 100, 0, Sub()
                                                                                                                          Target.Height = TargetHeight
                                                                                                                          ' The host's width is pushed from the height
                                                                                                                          ' animation's completion, and its height from the
                                                                                                                          ' width animation's completion.
                                                                                                                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                                                                                                                              OwnerWindow.Width = TargetWidth
                                                                                                                          End If
                                                                                                                      End Sub, False)
                                             Animar_Largura(Target, Target.ActualWidth, TargetWidth, Nothing, 100, 0, Sub()
                                                                                                                         Target.Width = TargetWidth
                                                                                                                         If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                                                                                                                             OwnerWindow.Height = TargetHeight
                                                                                                                         End If
                                                                                                                     End Sub, False)
                                         End Sub

        End If
    End Sub

    Private Sub Tela_Rel_Frete_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset to False for any key this handler does not consume, so
        ' those keys keep routing.
        e.Handled = True
        Select Case e.Key
            Case Key.P
                ' Masking with And means any combination that includes Ctrl, such as Ctrl+Shift+P,
                ' also prints, but only while the print button is enabled.
                If (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the screen through its control buttons.
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Frete_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' A Static local in an instance method persists per instance, so focus is forced only on
        ' the first Loaded, even though WPF raises Loaded again whenever the element is re-added
        ' to the tree.
        Static _hasFocusedOnLoad As Boolean = False
        If _hasFocusedOnLoad = True Then Exit Sub
        _hasFocusedOnLoad = True

        Text_Transportadora.Focus()
    End Sub
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Relatorio_Pesquisa_Concluida

        e.Handled = True

        ' A failed search shows a warning whose close callback moves focus to the next element,
        ' and no report is opened.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, , , , , , , , Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
            Exit Sub
        End If

        ' The wait overlay is shown first, and the async lambda then prepares and opens the
        ' report.
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Async Sub()

                                                                                                ' The logo path is read on a thread-pool task, while
                                                                                                ' control access (the combo and the print button) is
                                                                                                ' marshalled back to the UI thread with BeginInvoke;
                                                                                                ' the Await completes once that work is queued, not
                                                                                                ' when the report opens.
                                                                                                Await Task.Factory.StartNew(Sub()
                                                                                                                                Dim LogoPath As String = ""
                                                                                                                                LogoPath = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
                                                                                                                                Dispatcher.BeginInvoke(Sub()
                                                                                                                                                           Relatorio.Retorno_Foco = btnImprimir
                                                                                                                                                           ' The freight type is the Valor of the selected
                                                                                                                                                           ' Enum_Combo item, converted to a string.
                                                                                                                                                           Controlador.Abrir_Relatorios(CStr(CType(cbo_Tipo_Frete.SelectedItem, Enum_Combo).Valor), Controlador.Lista, LogoPath)
                                                                                                                                                       End Sub)
                                                                                                                            End Sub)

                                                                                            End Sub, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' The screen shrinks back to the root's minimum size after every search, whether it was
    ''' cancelled or an item was selected.
    ''' </summary>
    Private Sub _Pesquisa_Frete_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Frete_Proprio_Busca) Handles _Pesquisa_Frete.Terminou_Pesquisa
        Dim Cabecalho_Controle = Me.Janela_Responsavel

        Dim Element As FrameworkElement = Me

        Animar_Altura(Element, Element.ActualHeight, Me.Tela_Raiz.MinHeight,
            Nothing, 100, 0, Sub()
                                 Element.Height = Me.Tela_Raiz.MinHeight
                             End Sub, True)

        Animar_Largura(Element, Element.ActualWidth, Me.Tela_Raiz.MinWidth,
            Nothing, 100, 0, Sub()
                                 Element.Width = Me.Tela_Raiz.MinWidth
                             End Sub, True)

        ' Both branches end the method here, so the values of Cancelado and Entidade_Selecionada
        ' do not change what happens.
        If Entidade_Selecionada IsNot Nothing AndAlso Cancelado = True Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Before docking, resizing is disabled only when the owner window is a JaltaRioJanela_Host,
    ''' and other window types are left unchanged.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Acoplar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        Dim Cabecalho_Controle = Janela_Responsavel
        With Cabecalho_Controle
            If TypeOf (Cabecalho_Controle) Is JaltaRioJanela_Host Then
                .ResizeMode = ResizeMode.NoResize
            End If
        End With
    End Sub


End Class
