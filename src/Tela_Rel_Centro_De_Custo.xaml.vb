' Code-behind for a WPF report screen whose fields are bound to a Classe_Centro_De_Custo_Relatorio
' controller, which is set as its DataContext. Each lookup button calls the controller's
' Selecionar for branches, cost centers or departments. If a matching Tela_Busca_Basicos child
' then sits in Tela_Raiz, the screen animates to fit it while it is loaded and shrinks back to
' Tela_Raiz's minimum size when it unloads. Printing, by button or Ctrl+P, runs the controller's
' Pesquisar_Centros_De_Custo and maps required-field errors onto the matching inputs. The
' controller's Pesquisa_Concluida event then either reports a failure or shows a spinner and opens
' the report.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Excecao

Public Class Tela_Rel_Centro_De_Custo
    Private Tempo As Decimal = 100

    ''' <summary>
    ''' Declared WithEvents so that Controlador_Pesquisa_Concluida can subscribe with a Handles
    ''' clause; the same instance is the DataContext, so the bound fields and the search share one
    ''' state.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Centro_De_Custo_Relatorio

    Public Sub New()
        InitializeComponent()

        ' Every XAML binding without its own source resolves against Controlador.
        Me.DataContext = Controlador
    End Sub

    Private Sub Tela_Rel_Centro_De_Custo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Puts the caret in the first filter field when the screen appears.
        Text_Filial.Focus()
    End Sub

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Dtp_Inicio, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Filial, False, False, 2, Nothing, 0, False, True, True, "")

        ' Finds the search screen by exact runtime type among Tela_Raiz's children; FirstOrDefault
        ' yields Nothing when no such screen is present, which skips all resizing below.
        Dim Tela As Tela_Busca_Basicos(Of Filiais, Filiais) = Me.Tela_Raiz.Children.
                   Cast(Of UIElement).
                   Where(Function(telas) telas.GetType = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))).
                   Select(Function(telas) telas).
                   FirstOrDefault

        If Not Tela Is Nothing Then
            Dim Janela As Window = Janela_Responsavel
            Dim Elemento As FrameworkElement = Me
            ' The target size is a fixed 392 by 508 area plus the search screen's padding; with a
            ' padding of 10 on every side this gives 412 high and 528 wide.
            Dim AlturaFinal As Decimal = 392 + (Tela.Padding.Top + Tela.Padding.Bottom)
            Dim LarguraFinal As Decimal = 508 + (Tela.Padding.Right + Tela.Padding.Left)

            ' When the search screen goes away, both dimensions animate from their current actual
            ' size back to Tela_Raiz's minimum, and the completion callbacks pin Height and Width
            ' to those minimums.
            AddHandler Tela.Unloaded,
         Sub()
             Animar_Altura(Elemento, Elemento.ActualHeight,
                                      Tela_Raiz.MinHeight, Nothing,
                                      100, 0, Sub() Elemento.Height = Tela_Raiz.MinHeight, True)

             Animar_Largura(Elemento, Elemento.ActualWidth,
                                      Tela_Raiz.MinWidth, Nothing,
                                      100, 0, Sub() Elemento.Width = Tela_Raiz.MinWidth, True)

         End Sub

            ' On load both dimensions animate from the current actual size toward the computed
            ' target, and each completion callback fixes the final value on the element once its
            ' animation ends.
            AddHandler Tela.Loaded,
         Sub()

             Animar_Altura(Elemento, Elemento.ActualHeight,
                                      AlturaFinal, Nothing,
                                      100, 0, Sub()
                                                  Elemento.Height = AlturaFinal
                                                  ' The host window is resized only when it is a
                                                  ' JaltaRioJanela_Host. Each completion callback sets
                                                  ' the other dimension of the window, so the two
                                                  ' callbacks together size both.
                                                  If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = LarguraFinal
                                              End Sub, False)

             Animar_Largura(Elemento, Elemento.ActualWidth,
                                      LarguraFinal, Nothing,
                      100, 0, Sub()
                                  Elemento.Width = LarguraFinal
                                  If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = AlturaFinal
                              End Sub, False)

         End Sub
        End If
    End Sub

    ''' <summary>
    ''' Same lookup-and-resize pattern as the branch lookup, for cost centers; only the title, the
    ''' entity type and cbo_Filtrado, passed where the branch lookup passes Dtp_Inicio, differ.
    ''' </summary>
    Private Sub Text_Centro_Custo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Centro_Custo.Clicou_Lupa
        Controlador.Detalhe_Centro_Custo.Selecionar(Tela_Raiz, Tela_Em_Si, "Centros de Custo - Busca", cbo_Filtrado, Nothing, Text_Centro_Custo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Centro_Custo, False, False, 2, Nothing, 0, False, True, True, "")

        Dim Tela As Tela_Busca_Basicos(Of Centro_Custo, Centro_Custo) = Me.Tela_Raiz.Children.
                   Cast(Of UIElement).
                   Where(Function(telas) telas.GetType = GetType(Tela_Busca_Basicos(Of Centro_Custo, Centro_Custo))).
                   Select(Function(telas) telas).
                   FirstOrDefault

        If Not Tela Is Nothing Then
            Dim Janela As Window = Janela_Responsavel
            Dim Elemento As FrameworkElement = Me
            Dim AlturaFinal As Decimal = 392 + (Tela.Padding.Top + Tela.Padding.Bottom)
            Dim LarguraFinal As Decimal = 508 + (Tela.Padding.Right + Tela.Padding.Left)

            AddHandler Tela.Unloaded,
         Sub()
             Animar_Altura(Elemento, Elemento.ActualHeight,
                                      Tela_Raiz.MinHeight, Nothing,
                                      100, 0, Sub() Elemento.Height = Tela_Raiz.MinHeight, True)

             Animar_Largura(Elemento, Elemento.ActualWidth,
                                      Tela_Raiz.MinWidth, Nothing,
                                      100, 0, Sub() Elemento.Width = Tela_Raiz.MinWidth, True)

         End Sub

            AddHandler Tela.Loaded,
         Sub()

             Animar_Altura(Elemento, Elemento.ActualHeight,
                                      AlturaFinal, Nothing,
                                      100, 0, Sub()
                                                  Elemento.Height = AlturaFinal
                                                  If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = LarguraFinal
                                              End Sub, False)

             Animar_Largura(Elemento, Elemento.ActualWidth,
                                      LarguraFinal, Nothing,
                                      100, 0, Sub()
                                                  Elemento.Width = LarguraFinal
                                                  If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = AlturaFinal
                                              End Sub, False)

         End Sub
        End If
    End Sub

    ''' <summary>
    ''' Again the same pattern, for departments, passing Text_Centro_Custo in that position.
    ''' </summary>
    Private Sub Text_Departamento_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Departamento.Clicou_Lupa
        Controlador.Detalhe_Departamento.Selecionar(Tela_Raiz, Tela_Em_Si, "Departamentos - Busca", Text_Centro_Custo, Nothing, Text_Departamento.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Departamento, False, False, 2, Nothing, 0, False, True, True, "")

        Dim Tela As Tela_Busca_Basicos(Of Departamentos, Departamentos) = Me.Tela_Raiz.Children.
                   Cast(Of UIElement).
                   Where(Function(telas) telas.GetType = GetType(Tela_Busca_Basicos(Of Departamentos, Departamentos))).
                   Select(Function(telas) telas).
                   FirstOrDefault

        If Not Tela Is Nothing Then
            Dim Janela As Window = Janela_Responsavel
            Dim Elemento As FrameworkElement = Me
            Dim AlturaFinal As Decimal = 392 + (Tela.Padding.Top + Tela.Padding.Bottom)
            Dim LarguraFinal As Decimal = 508 + (Tela.Padding.Right + Tela.Padding.Left)

            AddHandler Tela.Unloaded,
         Sub()
             Animar_Altura(Elemento, Elemento.ActualHeight,
                                      Tela_Raiz.MinHeight, Nothing,
                                      100, 0, Sub() Elemento.Height = Tela_Raiz.MinHeight, True)

             Animar_Largura(Elemento, Elemento.ActualWidth,
                                      Tela_Raiz.MinWidth, Nothing,
                                      100, 0, Sub() Elemento.Width = Tela_Raiz.MinWidth, True)

         End Sub

            AddHandler Tela.Loaded,
         Sub()

             Animar_Altura(Elemento, Elemento.ActualHeight,
                                      AlturaFinal, Nothing,
                                      100, 0, Sub()
                                                  Elemento.Height = AlturaFinal
                                                  If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = LarguraFinal
                                              End Sub, False)

             Animar_Largura(Elemento, Elemento.ActualWidth,
                                      LarguraFinal, Nothing,
                                      100, 0, Sub()
                                                  Elemento.Width = LarguraFinal
                                                  If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = AlturaFinal
                                              End Sub, False)

         End Sub
        End If
    End Sub

    Private Sub Tela_Rel_Centro_De_Custo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marks the key as handled up front; each branch that does not act on the key sets it back
        ' to False so it keeps routing to other handlers.
        e.Handled = True

        ' Tested with a bitwise And, so Ctrl still counts when Shift or Alt is held too, e.g.
        ' Ctrl+Shift+P prints.
        Dim Botao_Ctrl_Apertado = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Botao_Ctrl_Apertado Then
                    ' Goes through the same handler as the button, but only while the button is
                    ' enabled, so the shortcut cannot print when the button could not.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            ' Escape is always consumed, even when Botoes_Controle_Tela is disabled and nothing is
            ' closed.
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Handling the tunnelling preview event stops a double-click from reaching anything inside
        ' Botoes_Controle_Tela or its bubbling handlers.
        e.Handled = True
    End Sub


    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Clears the error markers left by a previous attempt before validating again.
        Limpa_Mensagens_Erro(Me)

        ' Focus target for the dialog; stays on the print button unless a known required field is
        ' blank.
        Dim Controle_Foco As Object = btnImprimir

        If Ambiente.Seguranca.Habilita_Corporate = False Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                           "Este relatório é exclusivo das versões Corporate / Corporate Plus.",,,,,, Nothing, Text_Filial)
        End If

        Try
            ' Nothing is returned here; the report is opened from the Pesquisa_Concluida handler.
            Controlador.Pesquisar_Centros_De_Custo()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Nome_Campo must match these captions exactly; an unlisted name marks no field and
            ' leaves focus on the print button, but the message is still shown.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Controle_Foco = Dtp_Inicio
                    Dtp_Inicio.Mensagem_Erro = ex.Message

                Case "Data Final"
                    Controle_Foco = Dtp_Fim
                    Dtp_Fim.Mensagem_Erro = ex.Message

                Case "Filtrar por"
                    Controle_Foco = cbo_Filtrado
                    cbo_Filtrado.Mensagem_Erro = ex.Message

                Case "Tipo"
                    Controle_Foco = cbo_Tipo
                    cbo_Tipo.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,,, Nothing, Controle_Foco)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message,,,,,, Nothing, Controle_Foco)
        End Try
    End Sub


    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        ' A failure carried by the event is shown as a warning; the last argument is a callback
        ' that moves focus to the next element in tab order.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message,,,,,, Nothing, Nothing, Sub() MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)))
        Else
            ' On success a circular wait indicator is shown first, and the report is opened from
            ' the callback passed to Exibir_Tela.
            Dim Espera As New Espera_Circular
            Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
                                         Async Sub()
                                             ' Reading the logo runs on a thread-pool thread, so
                                             ' the UI thread keeps drawing the spinner.
                                             Await Task.Run(Sub()
                                                                Dim Logotipo As String = ""
                                                                Logotipo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
                                                                ' The report and focus objects belong to the UI
                                                                ' thread, so the work that touches them is queued
                                                                ' back on the Dispatcher instead of running on the
                                                                ' pool thread.
                                                                Dispatcher.BeginInvoke(Sub()
                                                                                           Relatorio.Retorno_Foco = btnImprimir
                                                                                           Controlador.Abrir_Relatorio()
                                                                                       End Sub)
                                                            End Sub)
                                         End Sub, Nothing, True, Nothing)
        End If
    End Sub

    Private Sub Dtp_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Fim.Data_Selecionada_Changed
        ' Changing the end date clears an error shown on the start date along with its warning
        ' text; when the start date has no error, its warning is left as it is.
        If Not String.IsNullOrEmpty(Dtp_Inicio.Mensagem_Erro) Then
            Dtp_Inicio.Mensagem_Erro = ""
            Dtp_Inicio.Mensagem_Atencao = ""
        End If
    End Sub
End Class
