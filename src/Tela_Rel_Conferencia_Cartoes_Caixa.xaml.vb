' Report screen where the user chooses a Filial and a Caixa through lookup screens and then prints
' through Controlador. The constructor builds the controller for the given report type and makes
' it the DataContext. The same report type is stored so that it can be passed again to
' Pesquisar_Cartoes_Cheques. Each lookup click opens a search screen in Tela_Raiz and sizes this
' screen around it: it grows to the lookup's size when the lookup loads and shrinks back to
' Tela_Raiz's minimum when it unloads. The controller's Pesquisa_Concluida event either reports an
' error or shows Tela_Espera, and the print error path hides that same wait screen.
#Region "Bibliotecas"
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
#End Region

Partial Public Class Tela_Rel_Conferencia_Cartoes_Caixa : Inherits JaltaRioTela_Acoplavel

#Region "Propriedades"

    ''' <summary>
    ''' WithEvents is what lets Controlador_Pesquisa_Concluida attach through Handles, and the
    ''' handler follows whatever instance is assigned here.
    ''' </summary>
    Public WithEvents Controlador As Classe_Conferencia_Cartoes_Caixa_Relatorio
    WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
    WithEvents _Busca_Basico_Caixas As Tela_Busca_Basicos(Of Caixas, Caixas)

    Dim Tempo As Decimal = 100
    ''' <summary>
    ''' Shared wait screen: Controlador_Pesquisa_Concluida shows it, and the generic error branch of
    ''' btnImprimir_Click hides it.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

    ''' <summary>
    ''' Kept from the constructor so that btnImprimir_Click passes the same report type to the
    ''' search that the controller was built with.
    ''' </summary>
    Dim _Tela_Relatorio As S9_Ambiente.Enumerador.Relatorios.Tipo_Relacionamentos_Cheques_Caixa_Cartoes

#End Region

    Public Sub New(ByVal Tela_Relatorio As Enumerador.Relatorios.Tipo_Relacionamentos_Cheques_Caixa_Cartoes)

        InitializeComponent()

        _Tela_Relatorio = Tela_Relatorio

        ' The controller gets the report type here and again per search, so both must stay in sync
        ' if either call changes.
        Controlador = New Classe_Conferencia_Cartoes_Caixa_Relatorio(Tela_Relatorio)

        ' Bindings in the XAML resolve against the controller from this point on, including the
        ' Filial text that Caixa_Clicou_Lupa pushes back before validating.
        DataContext = Controlador

    End Sub

#Region "Contrutor"

    'Tela Busca Filiais
    Private Sub Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Filial.Clicou_Lupa

        ' Selecionar is expected to place a Tela_Busca_Basicos for Filiais into
        ' Tela_Raiz.Children. The query below looks that screen up so that this screen can be
        ' sized around it.
        Controlador.Caixa.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Filial, Nothing, Filial.Text,
                                                    Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing,
                                                    False, False, , Nothing, 0, False, True, True, "")

        ' The match uses exact type equality, so a subclass of the lookup screen would not be
        ' found. FirstOrDefault yields Nothing when no such child exists, and in that case no
        ' resizing is wired.
        Dim _Busca_Basico_Filiais As Tela_Busca_Basicos(Of S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais) = _
            CType((From Telas As UIElement In Tela_Raiz.Children.Cast(Of UIElement)() _
                   Where Telas.GetType = GetType(Tela_Busca_Basicos(Of S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais)) _
                   Select Telas).FirstOrDefault, Tela_Busca_Basicos(Of S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais))

        If Not _Busca_Basico_Filiais Is Nothing Then

            ' Owner and Target are captured now, and the Loaded and Unloaded lambdas use these
            ' captured values later, not values read at event time.
            Dim Owner As Window = Janela_Responsavel

            Dim Target As FrameworkElement = Me

            ' Target size is a fixed 392 by 508 plus the lookup's own padding. For example,
            ' padding of 10 at the top and bottom gives a height of 392 + 20 = 412, and padding of
            ' 4 on each side gives a width of 508 + 8 = 516.
            Dim TargetHeight As Decimal = CDec(392 + (_Busca_Basico_Filiais.Padding.Top + _Busca_Basico_Filiais.Padding.Bottom)) 'Coloque a altura que deseja que apareça primeiro

            Dim TargetWidth As Decimal = CDec(508 + (_Busca_Basico_Filiais.Padding.Right + _Busca_Basico_Filiais.Padding.Left)) 'Coloque a Largura que deseja que apareça primeiro


            ' When the lookup leaves the tree, height and width animate back to Tela_Raiz's
            ' minimum over 100. The completion Subs then set the exact minimum, so rounding from
            ' the CInt start and end values cannot leave the size slightly off.
            AddHandler _Busca_Basico_Filiais.Unloaded, Sub()
                                                          Animar_Altura(Target,
                                                                        CInt(Target.ActualHeight),
                                                                        CInt(Tela_Raiz.MinHeight),
                                                                        Nothing,
                                                                        100,
                                                                        0,
                                                                        Sub() Target.Height = Tela_Raiz.MinHeight,
                                                                        True)

                                                          Animar_Largura(Target,
                                                                         CInt(Target.ActualWidth),
                                                                         CInt(Tela_Raiz.MinWidth),
                                                                         Nothing,
                                                                         100,
                                                                         0,
                                                                         Sub() Target.Width = Tela_Raiz.MinWidth,
                                                                         True)

                                                      End Sub

            ' Each completion Sub sets one dimension of this screen and the opposite dimension of
            ' a host owner, so the owner only has both dimensions once both animations have
            ' finished.
            AddHandler _Busca_Basico_Filiais.Loaded, Sub()
                                                        Animar_Altura(Target,
                                                                      CInt(Target.ActualHeight),
                                                                      CInt(TargetHeight),
                                                                      Nothing,
                                                                      100,
                                                                      0,
                                                                      Sub()
                                                                          ' The final value is assigned explicitly because the
                                                                          ' animation endpoints were truncated to Integer by
                                                                          ' CInt.
                                                                          Target.Height = CDbl(TargetHeight)
                                                                          ' Only a JaltaRioJanela_Host owner is resized; any
                                                                          ' other window keeps its size.
                                                                          If TypeOf Owner Is JaltaRioJanela_Host Then
                                                                              Owner.Width = CDbl(TargetWidth)
                                                                          End If
                                                                      End Sub,
                                                                      False)

                                                        Animar_Largura(Target,
                                                                       CInt(Target.ActualWidth),
                                                                       CInt(TargetWidth),
                                                                       Nothing,
                                                                       100,
                                                                       0,
                                                                       Sub()
                                                                           ' Between them, this completion and the height
                                                                           ' completion give the host owner its full target
                                                                           ' size.
                                                                           Target.Width = CDbl(TargetWidth)
                                                                           If TypeOf Owner Is JaltaRioJanela_Host Then
                                                                               Owner.Height = CDbl(TargetHeight)
                                                                           End If
                                                                       End Sub,
                                                                       False)

                                                     End Sub


        End If

    End Sub

    Private Sub Caixa_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Caixa.Clicou_Lupa

        ' UpdateSource forces the Filial text into its bound source now, so that a value typed but
        ' not yet committed (for example, when focus never left the field) is seen by the check
        ' below.
        Filial.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        ' The caixa lookup needs a filial first. Without a filial key the field is flagged, a
        ' dialog explains why, and closing the dialog returns focus to Filial.
        If IsNothing(Controlador.Caixa.Detalhe_Filial.Valor_Chave) Then

            Dim Mensagem As String = "O campo 'Filial' deve ser preenchido."

            Filial.Mensagem_Erro = Mensagem

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                           Titulo:="Atenção",
                           Mensagem:=Mensagem,
                           Tamanho:=Tamanhos_Dialogo_Modal.Media,
                           Callback_Fechar:=Sub() Filial.Focus())

            Exit Sub

        End If

        ' Unlike the filial lookup, this call passes Caixa_Nome as the display target and Caixa as
        ' an extra argument.
        Controlador.Caixa.Detalhe_Caixa.Selecionar(Tela_Raiz, Tela_Em_Si, "Caixas - Busca", Caixa_Nome, Nothing, Caixa.Text,
                                                   Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Caixa,
                                                   False, False, , Nothing, 0, True, True, True, "")

        ' Same exact-type lookup as for Filiais. If no matching child is found, the screen keeps
        ' its current size.
        Dim _Busca_Basico_Caixas As Tela_Busca_Basicos(Of S9_Classe_Dados.Caixas, S9_Classe_Dados.Caixas) = _
            CType((From Telas As UIElement In Tela_Raiz.Children.Cast(Of UIElement)() _
                   Where Telas.GetType = GetType(Tela_Busca_Basicos(Of S9_Classe_Dados.Caixas, S9_Classe_Dados.Caixas)) _
                   Select Telas).FirstOrDefault, Tela_Busca_Basicos(Of S9_Classe_Dados.Caixas, S9_Classe_Dados.Caixas))

        If Not _Busca_Basico_Caixas Is Nothing Then

            Dim Owner As Window = Janela_Responsavel

            Dim Target As FrameworkElement = Me

            Dim TargetHeight As Decimal = CDec(392 + (_Busca_Basico_Caixas.Padding.Top + _Busca_Basico_Caixas.Padding.Bottom)) 'Coloque a altura que deseja que apareça primeiro

            Dim TargetWidth As Decimal = CDec(508 + (_Busca_Basico_Caixas.Padding.Right + _Busca_Basico_Caixas.Padding.Left)) 'Coloque a Largura que deseja que apareça primeiro


            AddHandler _Busca_Basico_Caixas.Unloaded, Sub()
                                                         ' Mirrors the filial lookup: on unload the screen
                                                         ' animates back to Tela_Raiz's minimum, and the
                                                         ' completion Subs snap it to the exact value.
                                                         Animar_Altura(Target,
                                                                       CInt(Target.ActualHeight),
                                                                       CInt(Tela_Raiz.MinHeight),
                                                                       Nothing,
                                                                       100,
                                                                       0,
                                                                       Sub() Target.Height = Tela_Raiz.MinHeight,
                                                                       True)

                                                         Animar_Largura(Target,
                                                                        CInt(Target.ActualWidth),
                                                                        CInt(Tela_Raiz.MinWidth),
                                                                        Nothing,
                                                                        100,
                                                                        0,
                                                                        Sub() Target.Width = Tela_Raiz.MinWidth,
                                                                        True)

                                                     End Sub

            ' On open, grow to the target size. A JaltaRioJanela_Host owner is resized in the
            ' completion Subs.
            AddHandler _Busca_Basico_Caixas.Loaded, Sub()
                                                       Animar_Altura(Target,
                                                                     CInt(Target.ActualHeight),
                                                                     CInt(TargetHeight),
                                                                     Nothing,
                                                                     100,
                                                                     0,
                                                                     Sub()
                                                                         ' The explicit assignment removes any CInt
                                                                         ' truncation left by the animation.
                                                                         Target.Height = CDbl(TargetHeight)
                                                                         If TypeOf Owner Is JaltaRioJanela_Host Then
                                                                             Owner.Width = CDbl(TargetWidth)
                                                                         End If
                                                                     End Sub,
                                                                     False)

                                                       Animar_Largura(Target,
                                                                      CInt(Target.ActualWidth),
                                                                      CInt(TargetWidth),
                                                                      Nothing,
                                                                      100,
                                                                      0,
                                                                      Sub()
                                                                          Target.Width = CDbl(TargetWidth)
                                                                          If TypeOf Owner Is JaltaRioJanela_Host Then
                                                                              Owner.Height = CDbl(TargetHeight)
                                                                          End If
                                                                      End Sub,
                                                                      False)

                                                    End Sub


        End If

    End Sub

    ''' <summary>
    ''' Screen-level shortcuts: Ctrl+P prints and Escape closes. Every other key is handed back
    ''' unhandled so that normal input keeps working.
    ''' </summary>
    Private Sub Tela_Rel_Conferencia_Cartoes_Caixa_KeyDown(ByVal sender As Object, ByVal e As Input.KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front, and each branch that does not act on it turns
        ' Handled back off.
        e.Handled = True

        ' The masked test is true whenever Control is among the modifiers. For example, with
        ' Control and Shift held, (Control Or Shift) And Control equals Control, so Ctrl+Shift+P
        ' also prints.
        Dim _Control_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P

                If _Control_Pressionado Then

                    ' When the button is disabled, Ctrl+P is still consumed but nothing runs,
                    ' which matches what the button itself allows.
                    If btnImprimir.IsEnabled Then

                        btnImprimir_Click()

                    End If

                Else
                    ' A plain P is passed on unhandled, so it is not swallowed by the shortcut
                    ' logic.
                    e.Handled = False
                End If

            Case Key.Escape

                Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Loaded can fire again when the element re-enters the visual tree, so a flag limits the
    ''' initial focus to the first time.
    ''' </summary>
    Private Sub Tela_Rel_Conferencia_Cartoes_Caixa_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method keeps its value per instance across calls.
        Static _focusApplied As Boolean
        If _focusApplied Then Exit Sub
        _focusApplied = True

        Filial.Focus()

    End Sub

#End Region

#Region "Funções"

    ''' <summary>
    ''' This handler is also called directly from the Ctrl+P shortcut, which is why it declares no
    ''' parameters.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Printing is blocked unless the Corporate flag is enabled. In that case the dialog is
        ' built with btnImprimir among its arguments and the method returns before searching.
        If Not Ambiente.Seguranca.Habilita_Corporate Then

            Dim Dialogo_Corporate As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção",
                                                 "Este relatório é exclusivo das versões Corporate/Corporate Plus.",
                                                 Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing,
                                                 btnImprimir, False, "", True, False)

            Exit Sub

        End If

        ' Focus target for any error dialog. It stays on the button unless the failure points at a
        ' known field.
        Dim Tela_Foco_Erro As Object = btnImprimir

        Try

            Controlador.Pesquisar_Cartoes_Cheques(_Tela_Relatorio)

        Catch Campo_Obrigatorio As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Only a "Filial" field name redirects focus and shows an inline error. Any other
            ' required-field name keeps focus on the button and shows only the dialog.
            Select Case Campo_Obrigatorio.Nome_Campo

                Case "Filial"

                    Tela_Foco_Erro = Filial
                    Filial.Mensagem_Erro = Campo_Obrigatorio.Message

            End Select

            ' The specific catch must come before the generic one, otherwise it would never be
            ' reached.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                           "Atenção",
                           Campo_Obrigatorio.Message,
                           Foco_Final:=CType(Tela_Foco_Erro, UIElement))

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                           "Erro",
                           ex.Message,
                           Foco_Final:=CType(Tela_Foco_Erro, UIElement))
            ' The error path also hides Tela_Espera so that a failed search does not leave the
            ' wait screen shown.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)


        End Try

    End Sub

    Private Sub ScheduleOpenReport()

        ' BeginInvoke queues OpenReport on the UI dispatcher and returns at once, so the report
        ' opens only after the work currently running on that thread has finished.
        Dispatcher.BeginInvoke(New Action(AddressOf OpenReport))

    End Sub

    Private Sub OpenReport()

        ' The focus-return target is set before the report opens, so that it is already in place
        ' when the report hands focus back.
        Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorio()

    End Sub

#Region "Eventos"

    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' The event is marked handled before anything else, on both the error and the success
        ' path.
        e.Handled = True

        If Not e.Exception Is Nothing Then

            ' A failed search shows its message, and closing the dialog moves focus to the next
            ' element in tab order. The method then stops without showing the wait screen.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Callback_Fechar:=Sub() MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next)))

            Exit Sub

        End If

        Dim Tela_Foco_Erro As Object = btnImprimir
        Dim Campo As String = ""

        Dim CamPar1 As String = ""

        CamPar1 = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Logotipo_Pequena

        Dim Registros As Integer = Controlador.Lista.Count

        ' On success the shared wait screen is shown over Tela_Raiz, with ShowScreenAsync passed
        ' as its callback.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si,
                    False, 300, 0,
                    True, AddressOf ShowScreenAsync,
                    Nothing, True, Nothing)

    End Sub

#End Region

#End Region

#Region "Validação"

    ''' <summary>
    ''' Marking the tunneling preview event handled stops the double-click there, so neither the
    ''' control buttons nor their children receive it.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles _
        Botoes_Controle_Tela.PreviewMouseDoubleClick

        e.Handled = True

    End Sub

#End Region

End Class
