' Drives a WPF screen that runs a report through the `Classe_Saldo_Caixa_Relatorio` controller,
' which is also the screen's data context. A lookup lets the user pick a filial, and the screen
' grows to fit the lookup while it is open. Printing first checks `Seguranca.Habilita_Corporate`
' and shows a wait spinner, then calls `Pesquisar_Saldo_Caixas`. The controller's
' `Pesquisa_Concluida` event hides the spinner and then shows the error or opens the report.
' Ctrl+P, Escape and a help popup give shortcuts to printing, closing and help.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Animacoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Permissao
Imports JaltaRio_Classe_Dados

Public Class Tela_Rel_Saldo_Caixas

    ''' <summary>
    ''' Declared `WithEvents` so that `Controlador_Pesquisa_Concluida` can handle its completion
    ''' event; the same instance is the binding source set in the constructor.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Saldo_Caixa_Relatorio
    ''' <summary>
    ''' One spinner instance per screen, shown and hidden again on every print attempt.
    ''' </summary>
    Private Tela_Espera As New S9_Funcoes.Espera_Circular
    Private Tempo As Decimal = 50

#Region "Contrução Tela"
    Sub New()

        InitializeComponent()

        ' Set after `InitializeComponent` so every XAML binding on this screen resolves against
        ' the controller.
        DataContext = Controlador


    End Sub
#End Region

#Region "Geral"
    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Filial.Clicou_Lupa

        ' Opens the filial lookup, passing the current text of `Text_Filial` and the field itself
        ' to `Detalhe_Filial.Selecionar`.
        Controlador.Detalhe_Filial.Selecionar(
            Tela_Raiz,
            Tela_Em_Si,
            "Filiais - Busca",
            btnImprimir,
            Nothing,
            Text_Filial.Text,
            Nothing,
            Nothing,
            Nothing,
            "",
            Nothing,
            Nothing,
            Nothing,
            Text_Filial,
            False,
            False,
            Estilo_Borda_Fundo_Modulos.Padrao,
            Nothing,
            0,
            False,
            True,
            True,
            "")


        ' Finds the lookup by exact type among the children of `Tela_Raiz`, so a subclass would
        ' not match. `FirstOrDefault` yields `Nothing` when no lookup was added, and then no
        ' resize handlers are attached.
        Dim Tela As Tela_Busca_Basicos(Of Filiais, Filiais) = (From Telas As UIElement In Tela_Raiz.Children Where Telas.GetType = GetType(Tela_Busca_Basicos(Of Filiais, Filiais)) Select Telas).FirstOrDefault

        If Tela IsNot Nothing Then

            ' The window, the target element and the sizes are captured in locals so that the
            ' lambdas below use the values computed when the lookup opened.
            Dim ParentWindow As Window = Janela_Responsavel
            Dim TargetElement As FrameworkElement = Me
            ' The lookup's vertical padding is added to a base height; for example, padding of 10
            ' at top and bottom gives 392 + 20 = 412.
            Dim ExpandedHeight As Decimal = CDec(392 + (Tela.Padding.Top + Tela.Padding.Bottom))
            Dim ExpandedWidth As Decimal = CDec(508 + (Tela.Padding.Right + Tela.Padding.Left))

            ' When the lookup leaves the tree, both dimensions animate back to the minimum size of
            ' `Tela_Raiz`. Each completion callback then sets `Height` or `Width` to that minimum
            ' explicitly.
            AddHandler Tela.Unloaded, Sub()
                                          Animar_Altura(TargetElement,
                                                        CInt(TargetElement.ActualHeight),
                                                        CInt(Tela_Raiz.MinHeight),
                                                        Nothing,
                                                        100,
                                                        0,
                                                        Sub() TargetElement.Height = Tela_Raiz.MinHeight,
                                                        True)
                                          Animar_Largura(TargetElement,
                                                         CInt(TargetElement.ActualWidth),
                                                         CInt(Tela_Raiz.MinWidth),
                                                         Nothing,
                                                         100,
                                                         0,
                                                         Sub() TargetElement.Width = Tela_Raiz.MinWidth,
                                                         True)
                                      End Sub

            ' When the lookup appears, the screen animates up to the expanded size. If the hosting
            ' window is a `JaltaRioJanela_Host`, it is resized as well.
            AddHandler Tela.Loaded, Sub()
                                        Animar_Altura(TargetElement,
                                                      CInt(TargetElement.ActualHeight),
                                                      CInt(ExpandedHeight),
                                                      Nothing,
                                                      100,
                                                      0,
                                                      Sub()
                                                          ' The height animation's completion sets the
                                                          ' window's width, and the width animation's
                                                          ' completion sets the window's height, so the window
                                                          ' reaches full size only after both animations have
                                                          ' finished.
                                                          TargetElement.Height = ExpandedHeight
                                                          If TypeOf ParentWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                                              ParentWindow.Width = ExpandedWidth
                                                          End If
                                                      End Sub,
                                                      False)
                                        Animar_Largura(TargetElement,
                                                       CInt(TargetElement.ActualWidth),
                                                       CInt(ExpandedWidth),
                                                       Nothing,
                                                       100,
                                                       0,
                                                       Sub()
                                                           TargetElement.Width = ExpandedWidth
                                                           If TypeOf ParentWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                                               ParentWindow.Height = ExpandedHeight
                                                           End If
                                                       End Sub,
                                                       False)
                                    End Sub

        End If

    End Sub

    ''' <summary>
    ''' Serves both the print button and the Ctrl+P shortcut, which calls it directly.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' The edition check runs before the spinner appears, so this message never has to hide a
        ' spinner.
        If Not Seguranca.Habilita_Corporate Then

            Exibir(Tela_Raiz,
                  Tela_Em_Si,
                   "Atenção",
                   "Relatório exclusivo para versões Corporate/Corporate Plus.",
                   Nothing,
                   Nothing,
                   False,
                   "",
                   Tamanhos_Dialogo_Modal.Minimo,
                   Objeto:=Nothing,
                   Botao_Ok:=btnImprimir)

            Exit Sub

        End If

        ' The spinner appears before the search. Each catch branch hides it before showing its
        ' dialog, so the spinner never stays over an error message.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True)

        Try

            ' On success nothing more happens here; the spinner stays up until
            ' `Controlador_Pesquisa_Concluida` hides it.
            Controlador.Pesquisar_Saldo_Caixas()

        Catch ex As Relatorio_Exclusivo_Corporate

            Ocultar_Tela(Tela_Espera,
                         300,
                         0,
                         True,
                         Sub()
                             Exibir(Tela_Raiz,
                                    Tela_Em_Si,
                                    "Atenção",
                                    ex.Message,
                                    Nothing,
                                    Nothing,
                                    False,
                                    "",
                                    Tamanhos_Dialogo_Modal.Minimo,
                                    Objeto:=Nothing,
                                    Botao_Ok:=btnImprimir)

                         End Sub)

        Catch ex As Campo_Obrigatorio_Branco

            ' A missing required field passes `Text_Filial` as `Botao_Ok`, whereas the Corporate
            ' branch passes `btnImprimir`.
            Ocultar_Tela(Tela_Espera,
                         300,
                         0,
                         True,
                         Sub()
                             Exibir(Tela_Raiz,
                                    Tela_Em_Si,
                                  "Atenção",
                                   ex.Message,
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Minimo,
                                   Objeto:=Nothing,
                                   Botao_Ok:=Text_Filial)
                         End Sub)


        Catch ex As Exception

            ' Any other exception shows its message with no `Botao_Ok` target.
            Ocultar_Tela(Tela_Espera,
                         300,
                         0,
                         True,
                         Sub()
                             Exibir(Tela_Raiz,
                                    Tela_Em_Si,
                                  "Atenção",
                                   ex.Message,
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Minimo,
                                   Objeto:=Nothing,
                                   Botao_Ok:=Nothing)
                         End Sub)

        End Try


    End Sub

    ''' <summary>
    ''' Each key is first marked handled, and the flag is cleared again for keys this screen does
    ''' not use, so those keys still reach the focused control.
    ''' </summary>
    Private Sub Tela_Rel_Saldo_Caixas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        ' A bitwise test, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim Estado_Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P

                If Estado_Ctrl Then

                    ' Ctrl+P does nothing while the button is disabled, so the shortcut keeps the
                    ' button's enabled state.
                    If btnImprimir.IsEnabled Then

                        btnImprimir_Click()

                    End If

                Else

                    ' A plain P is left unhandled so it can still be typed into a text field.
                    e.Handled = False

                End If


            Case Key.Escape

                ' Escape closes the screen, and the key stays handled.
                Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Rel_Saldo_Caixas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A `Static` local in an instance method lives once per instance, so the setup below runs
        ' only on the first `Loaded` even if WPF raises the event again.
        Static Carregada As Boolean = False
        If Carregada Then Exit Sub
        Carregada = True

        'Anexar o valo chave a sub tabela de filiais
        Controlador.Detalhe_Filial.Valor_Chave = Filial_Atual.Instancia.Codigo

        ' Focus goes to the filial field when it is editable, otherwise to the print button, so
        ' keyboard input has a target from the start.
        If Text_Filial.IsEnabled Then

            Text_Filial.Focus()

        Else

            btnImprimir.Focus()

        End If
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' The event is marked handled on both the error path and the success path.
        e.Handled = True

        ' An exception from the search is shown only after the spinner has finished hiding,
        ' through the `Ocultar_Tela` callback.
        If e.Exception IsNot Nothing Then

            Ocultar_Tela(Tela_Espera,
                          300,
                          0,
                          True,
                          Sub()
                              Exibir(Tela_Raiz,
                                     Tela_Em_Si,
                                     "Atenção",
                                     e.Exception.Message,
                                     Nothing,
                                     Nothing,
                                     False,
                                     "",
                                     Tamanhos_Dialogo_Modal.Minimo,
                                     Objeto:=Nothing,
                                     Botao_Ok:=Nothing)
                          End Sub)
            Exit Sub
        End If

        ' On success, the report opens inside the hide callback, so the spinner is gone before
        ' `Abrir_Relatorio_Saldos_Caixas` runs.
        Ocultar_Tela(Tela_Espera,
                     300,
                     0,
                     True,
                     Sub()
                         Controlador.Abrir_Relatorio_Saldos_Caixas()
                     End Sub)

    End Sub

#End Region

#Region "Ajuda"

    Private Sub B_Ajuda_Rel_Saldos_Todos_Caixas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Rel_Saldos_Todos_Caixas.MouseUp

        ' A `Static` reference keeps the last help popup of this screen instance.
        Static Ajuda_Rel_Saldos_Todos_Caixas As Ajuda_Rel_Saldos_Todos_Caixas

        ' A new popup is created only when none exists yet or the previous one is no longer
        ' visible, so repeated clicks while it is open do not stack duplicates.
        If Ajuda_Rel_Saldos_Todos_Caixas Is Nothing OrElse Ajuda_Rel_Saldos_Todos_Caixas.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Nao_Visivel Then
            Ajuda_Rel_Saldos_Todos_Caixas = New Ajuda_Rel_Saldos_Todos_Caixas
            Ajuda_Rel_Saldos_Todos_Caixas.Mostrar(Me, B_Ajuda_Rel_Saldos_Todos_Caixas)
        End If

    End Sub

#End Region

End Class
