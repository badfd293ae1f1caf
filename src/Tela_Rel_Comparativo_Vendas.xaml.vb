' Drives a sales-comparison report screen: the user fills fields bound to the Controlador,
' generates a pie chart and can then print it as an image. Generating hides the chart, shows the
' shared Tela_Espera overlay and calls Controlador.Pesquisar; validation exceptions are mapped
' back to the matching field, while results arrive through the Pesquisa_Concluida event, which
' rebuilds Itens_Colecao and shows the chart again. Printing captures Grid_Imagem at device
' resolution and passes the picture to Controlador.Abrir_Relatorio. The branch lookup enlarges
' this screen, and the host window when it is a JaltaRioJanela_Host, while the search screen is
' open.
Imports System.Collections.ObjectModel
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados

''' <summary>
''' Interação lógica para Tela_Rel_Comparativo_Vendas.xam
''' </summary>
Partial Public Class Tela_Rel_Comparativo_Vendas
    Inherits JaltaRioTela_Acoplavel
#Region "Declarações"

    ''' <summary>
    ''' WithEvents is required for the Handles Controlador.Pesquisa_Concluida clause below; the same
    ''' instance is also the DataContext, so the form fields and the search read and write one
    ''' shared state.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Relatorio_Comparativo_Vendas

#End Region

#Region "Construtor"

    Public Sub New()

        InitializeComponent()

        ' Bindings declared in the XAML resolve against the controller from here on, so the fields
        ' the controller validates in Pesquisar are the ones the user edits.
        Me.DataContext = Me.Controlador

    End Sub

#End Region

#Region "Tela"

    Private Sub Tela_Rel_Acompanhamento_Estoque_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marks every key as handled up front and reverts it in Case Else, so only Escape is
        ' consumed and all other keys keep bubbling.
        e.Handled = True

        Select Case e.Key

            Case Key.Escape

                ' Escape closes the screen only while the print button is enabled; otherwise the
                ' key is still swallowed and nothing happens.
                If BtnImprimir.IsEnabled Then Call Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub btnImprimir_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnImprimir.Click

        Try

            ' Cria o controle de espera
            Dim Espera As New Espera_Circular

            ' Exibe a tela de progresso
            Call Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Async Sub()

                                                                                                     ' The capture is posted back to the dispatcher
                                                                                                     ' because reading PresentationSource and rendering
                                                                                                     ' Grid_Imagem must happen on the UI thread.
                                                                                                     Await Task.Run(Sub()

                                                                                                                        Me.Dispatcher.BeginInvoke(Sub()

                                                                                                                                                      Try
                                                                                                                                                      ' TransformToDevice holds the monitor scaling; at
                                                                                                                                                      ' 150% scaling M11 is 1.5, giving 1.5 × 96 = 144
                                                                                                                                                      ' DPI, so the screenshot matches the pixels actually
                                                                                                                                                      ' on screen instead of a blurry 96-DPI render.
                                                                                                                                                      Dim Transform_Matrix As Media.Matrix = PresentationSource.FromVisual(Me.Grid_Imagem).CompositionTarget.TransformToDevice

                                                                                                                                                      Dim Dpi_X As Double = Transform_Matrix.M11 * 96

                                                                                                                                                      Dim Dpi_Y As Double = Transform_Matrix.M22 * 96

                                                                                                                                                      Dim stream_Imagem_Grafico = Auxiliar_ScreenShot.Gera_Stream_ScreenShot(Me.Grid_Imagem, Dpi_X, Dpi_Y)

                                                                                                                                                      Dim Imagem_Grafico As System.Drawing.Image = System.Drawing.Image.FromStream(stream_Imagem_Grafico)

                                                                                                                                                      ' Tells the report which control should receive
                                                                                                                                                      ' focus when it closes.
                                                                                                                                                      Relatorio.Retorno_Foco = BtnImprimir
                                                                                                                                                      Controlador.Abrir_Relatorio(Imagem_Grafico)

                                                                                                                                                      ' The log entry is written only when Abrir_Relatorio
                                                                                                                                                      ' returned without throwing.
                                                                                                                                                      Call Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Rel_Comparativo_Vendas, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimiu, "Imprimiu relatório")
                                                                                                                                                      Catch Excec_Relatorio As Exception
                                                                                                                                                          ' Errors raised during capture or report opening are
                                                                                                                                                          ' caught here, inside the dispatched delegate,
                                                                                                                                                          ' because the outer Try has already returned by the
                                                                                                                                                          ' time this code runs.
                                                                                                                                                          Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Excec_Relatorio.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, BtnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
                                                                                                                                                      End Try

                                                                                                                                                  End Sub)

                                                                                                                    End Sub)

                                                                                                     ' Hides the waiting overlay created for this print
                                                                                                     ' only; it is a separate instance from Tela_Espera.
                                                                                                     Call Modulo_Animacoes.Ocultar_Tela(Espera)

                                                                                                 End Sub, Nothing, True, Nothing)

        Catch Excec As Exception

            Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Excec.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, BtnImprimir, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub Tela_Rel_Acompanhamento_Estoque_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again whenever the screen is re-added to the visual tree; the Static
        ' flag keeps the initial focus on Text_Filiais to the first load only.
        Static _focusRequested As Boolean = False

        If _focusRequested Then Exit Sub

        _focusRequested = True

        Call Text_Filiais.Focus()

    End Sub

#End Region

#Region "Busca Filiais"

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Swallows double-clicks on the control buttons before they reach any handler below them.
        e.Handled = True

    End Sub

    Private Sub Text_Filiais_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filiais.Clicou_Lupa

        ' Opens the branch search with the current text as the starting filter and Text_Filiais as
        ' the control that receives the selection.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Data_Inicial, Nothing, Text_Filiais.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(70, 10, 70, 10), Text_Filiais, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

        ' Looks for the search screen among Tela_Raiz children by exact type, so a subclass would
        ' not match; FirstOrDefault gives Nothing when none is open and the resize below is
        ' skipped.
        Dim Tela_Busca_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais) = Tela_Raiz.Children.Cast(Of Object).Select(Function(telas) DirectCast(telas, UIElement)).Where(Function(telas) telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))).Select(Function(telas) telas).FirstOrDefault()

        If Tela_Busca_Filiais IsNot Nothing Then

            Dim _ownerWindow As Window = Janela_Responsavel

            Dim _target As FrameworkElement = Me

            ' Target size is a 500 × 350 content area plus the search screen padding; with 70
            ' left/right and 10 top/bottom padding that is 640 wide by 370 tall.
            Dim _targetHeight As Decimal = 350 + (Tela_Busca_Filiais.Padding.Top + Tela_Busca_Filiais.Padding.Bottom)

            Dim _targetWidth As Decimal = 500 + (Tela_Busca_Filiais.Padding.Right + Tela_Busca_Filiais.Padding.Left)

            ' Tratamento para quando a janela .net for fechada, pelo ALT+F4.
            AddHandler Tela_Busca_Filiais.Unloaded, Sub()

                                                        ' When the search screen leaves the tree this screen
                                                        ' shrinks back to Tela_Raiz minimum size; the
                                                        ' completion callback sets the final value
                                                        ' explicitly once the animation ends.
                                                        Call Modulo_Animacoes.Animar_Altura(_target, _target.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub()
                                                                                                                                                       _target.Height = Tela_Raiz.MinHeight
                                                                                                                                                   End Sub, True)

                                                        Call Modulo_Animacoes.Animar_Largura(_target, _target.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub()
                                                                                                                                                     _target.Width = Tela_Raiz.MinWidth
                                                                                                                                                 End Sub, True)

                                                    End Sub

            AddHandler Tela_Busca_Filiais.Loaded, Sub()

                                                      Call Modulo_Animacoes.Animar_Altura(_target, _target.ActualHeight, _targetHeight, Nothing, 100, 0, Sub()
                                                                                                                                               ' The host window width is applied when the height
                                                                                                                                               ' animation finishes, and its height when the width
                                                                                                                                               ' animation finishes, so the window ends at the same
                                                                                                                                               ' target size as this screen.
                                                                                                                                               _target.Height = _targetHeight
                                                                                                                                               ' The owner window is resized only when it is a
                                                                                                                                               ' JaltaRioJanela_Host.
                                                                                                                                               If TypeOf _ownerWindow Is JaltaRioJanela_Host Then _ownerWindow.Width = _targetWidth
                                                                                                                                           End Sub, False)

                                                      Call Modulo_Animacoes.Animar_Largura(_target, _target.ActualWidth, _targetWidth, Nothing, 100, 0, Sub()
                                                                                                                                              _target.Width = _targetWidth
                                                                                                                                              If TypeOf _ownerWindow Is JaltaRioJanela_Host Then _ownerWindow.Height = _targetHeight
                                                                                                                                          End Sub, False)

                                                  End Sub
        End If

    End Sub

#End Region
    ''' <summary>
    ''' One overlay instance shared by BtnGerarGrafico_Click, which shows it, and
    ''' Controlador_Pesquisa_Concluida and the catch blocks, which hide it; a separate instance
    ''' would leave the shown overlay on screen.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

#Region "Eventos"

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        ' The chart is bound to Itens_Colecao only the first time; later searches clear the same
        ' ObservableCollection, whose change notifications refresh both the slices and the legend.
        If Grafico.ItemsSource Is Nothing Then

            Me.Grafico.ItemsSource = Itens_Colecao

            Me.Grafico.Legenda = Itens_Colecao

        Else

            Me.Itens_Colecao.Clear()

        End If

        If e.Exception IsNot Nothing Then

            Call Modulo_Animacoes.Ocultar_Tela(Tela_Espera)

            ' After the dialog closes, focus moves to the next element; the chart stays hidden
            ' because the generate click collapsed it.
            Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)

        Else

            ' Builds Controlador.Lista_Final, which both the total and the slices below read, so
            ' it must run before them.
            Controlador.Processa_Lista_Grafico()

            ' The chart total is the sum of all sold values; items of 100, 50 and 50 give 200, and
            ' each slice keeps its own value, so the slices would show 50%, 25% and 25%.
            Grafico.Total = (From L As Item_Relatorio_Comparativo_Vendas In Controlador.Lista_Final Select L.Valor_Vendido).ToList.Sum()

            For Each Item In Controlador.Lista_Final

                Itens_Colecao.Add(New JaltaRioControls.JaltaRioPedacoPizza With {.Valor = Item.Valor_Vendido, .Descricao = Item.Nome})

            Next

            ' Shows the chart and print button only after every slice has been added.
            Call Seta_Visibilidade_Grafico(True)

            Call Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
        End If

    End Sub

#End Region

#Region "Rotina de geração do gráfico"
    ''' <summary>
    ''' Class-level Dim is private; the collection lives as long as the screen so the chart binding
    ''' stays valid between searches.
    ''' </summary>
    Dim Itens_Colecao As New ObservableCollection(Of JaltaRioControls.JaltaRioPedacoPizza)
    Private Sub BtnGerarGrafico_Click(sender As Object, e As RoutedEventArgs) Handles BtnGerarGrafico.Click

        ' Hides the previous chart before searching, so a failed search never leaves stale results
        ' visible.
        Call Seta_Visibilidade_Grafico(False)

        ' Default control to focus after an error dialog; replaced below when the exception names
        ' a known field.
        Dim Primeiro_Objeto As Control = BtnGerarGrafico

        ' Clears the error marks from the previous attempt so only fields failing this validation
        ' stay marked.
        Call Limpa_Mensagens_Erro(Me)

        Try
            Call Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

            Controlador.Pesquisar()
        Catch Ex As Validacao.Campo_Obrigatorio_Branco

            ' Field names are matched as exact strings; an unlisted name leaves focus on the
            ' generate button and marks no field.
            Select Case Ex.Nome_Campo

                Case "Data Inicial"

                    Primeiro_Objeto = Data_Inicial

                    DirectCast(Data_Inicial, JaltaRioTextBox).Mensagem_Erro = Ex.Message

                Case "Data Final"

                    Primeiro_Objeto = Data_Final

                    DirectCast(Data_Final, JaltaRioTextBox).Mensagem_Erro = Ex.Message

                Case "Nº de divisões"

                    Primeiro_Objeto = Text_Numero

                    DirectCast(Text_Numero, JaltaRioTextBox).Mensagem_Erro = Ex.Message

            End Select

            ' The dialog is opened from the hide callback, so it appears only after the overlay
            ' has gone.
            Call Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                     Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Primeiro_Objeto, Nothing, "", TextAlignment.Center, False, True, False)
                                                                 End Sub, , )

        Catch Ex As Validacao.Campo_Incorreto

            Select Case Ex.Nome_Campo
                ' Only the branch field is mapped for an incorrect value; other fields fall back
                ' to the generate button.
                Case "Filial Acesso"

                    Primeiro_Objeto = Text_Filiais

                    Text_Filiais.Mensagem_Erro = Ex.Message

            End Select

            Call Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                     Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Primeiro_Objeto, Nothing, "", TextAlignment.Center, False, True, False)
                                                                 End Sub, , )

        Catch Ex As Exception

            ' Any other failure shows a generic error dialog and still focuses Primeiro_Objeto.
            Call Modulo_Animacoes.Ocultar_Tela(Tela_Espera, , , , Sub()
                                                                     Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Primeiro_Objeto, Nothing, "", TextAlignment.Center, False, True, False)
                                                                 End Sub, , )

        End Try

    End Sub

#End Region

#Region "Visibilidade"

    ''' <summary>
    ''' Both showing and hiding animate the screen to the same 800 × 532 size; Mostra only toggles
    ''' the print button and the chart grid.
    ''' </summary>
    Private Sub Seta_Visibilidade_Grafico(ByVal Mostra As Boolean)

        ' Mostra tela.
        BtnImprimir.Visibility = If(Mostra = False, Visibility.Collapsed, Visibility.Visible)

        Grid_Imagem.Visibility = If(Mostra = False, Visibility.Collapsed, Visibility.Visible)

        ' The completion callbacks set Height and Width explicitly so the final size does not
        ' depend on the animation.
        Call Animar_Altura(Me, Me.ActualHeight, 532, , 100, , Sub()
                                                                   Me.Height = 532.0
                                                               End Sub, True)

        Call Animar_Largura(Me, Me.ActualWidth, 800, , 100, , Sub()
                                                                  Me.Width = 800.0
                                                              End Sub, True)
    End Sub

#End Region

End Class
