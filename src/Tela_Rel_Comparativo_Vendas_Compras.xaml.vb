' Drives a report screen that charts two monthly totals, entrada and saída, for a filial over
' eight consecutive months, and can print that chart. Generating goes through the controller: the
' click shows a wait overlay and calls Gerar_Grafico, then the controller's Pesquisa_Concluida
' event builds the eight-month list, reveals the chart and, once the overlay is hidden, scales
' bars and axis lines to the available height. Validation exceptions from the controller are
' mapped back to the filial search field. Lista_Final keeps the last built list, which printing
' sends along with a screenshot of the chart.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes.Animacoes
Imports JaltaRioControls
Imports S9_Funcoes.Dialogo
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public Class AsyncScreenHost


    ''' <summary>
    ''' Shared wait overlay: shown by the generate click and hidden either in that click's Catch
    ''' blocks or in Pesquisa_Concluida, so every path after a successful Gerar_Grafico call must
    ''' end by hiding it.
    ''' </summary>
    Dim Tela_Espera As New S9_Funcoes.Espera_Circular

    ''' <summary>
    ''' Last eight-month list built by Pesquisa_Concluida; Monta_Relatorio scales it in place and
    ''' printing passes it to the controller.
    ''' </summary>
    Dim Lista_Final As New List(Of Grupo_Barras)

    ''' <summary>
    ''' Classe Controladora responsável por todas os processos relacionados aos objetos da Classe de Dados.
    ''' </summary> 
    Private WithEvents Controlador As New Classe_Relatorio_Comparativo_Vendas_Compras

    Private Sub B_Gerar_Grafico_Click(sender As Object, e As RoutedEventArgs) Handles B_Gerar_Grafico.Click
        ' Focus returns here after an error dialog unless a Catch block points it at a specific
        ' field.
        Dim Controle_Foco As Control = B_Gerar_Grafico
        Limpa_Mensagens_Erro(Me)
        Try
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, Nothing, True, Nothing)
            ' The chart is not built here; results arrive later through
            ' Controlador_Pesquisa_Concluida, which hides the overlay.
            Controlador.Gerar_Grafico()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only the "Filial" field name is mapped; any other name keeps focus on the button and
            ' shows just the dialog.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Controle_Foco = Busca_Filial
                    Busca_Filial.Mensagem_Erro = ex.Message
            End Select
            ' The dialog is shown only from the overlay's hide callback, so it never appears under
            ' the wait screen.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False), False, Nothing)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                ' Access-rights failures on the filial are reported on the same search field as a
                ' blank filial.
                Case "Filial Acesso"
                    Controle_Foco = Busca_Filial
                    Busca_Filial.Mensagem_Erro = ex.Message
            End Select
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False), False, Nothing)
        Catch ex As Exception
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False), False, Nothing)
        End Try

    End Sub

    Private Sub Tela_Rel_Comparativo_Vendas_Compras_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static keeps its value across calls, so focus is set only on the first Loaded even if
        ' the screen is unloaded and loaded again.
        Static Entrou As Boolean = False

        If Entrou Then Exit Sub

        Entrou = True

        Busca_Filial.Focus()
    End Sub

    Private Sub Monta_Relatorio(Lista As List(Of Grupo_Barras))


        ' Max throws on an empty list; callers pass Lista_Final, which always holds eight entries
        ' when this runs.
        Dim Max_Entrada As Decimal = Lista.Max(Function(G) G.Entrada)
        Dim Max_Saida As Decimal = Lista.Max(Function(G) G.Saida)
        Dim Max_Valor As Decimal = Math.Max(Max_Entrada, Max_Saida)

        Dim Altura_Util As Double = Linhas.ActualHeight

        ' Value units per pixel. With Max_Valor 3000 and a height of 300 this is 10; when
        ' Max_Valor is 0 the step from Determina_Intervalo (100) is used instead, avoiding a zero
        ' divisor later.
        Dim Pixel_TL_Grafico As Double = Convert.ToDouble(If(Max_Valor > 0, Max_Valor, Determina_Intervalo(Max_Valor))) / Linhas.ActualHeight

        Dim Intervalo_Linha As Integer = Determina_Intervalo(Max_Valor)


        Dim Lista_Linhas As New List(Of Linhas_Grafico)

        Dim Valor_TL As Integer = 0
        Dim Altura_Linha As Integer = 0

        Dim Quantidade_Linhas As Integer = Max_Valor / Intervalo_Linha

        While Altura_Linha < Altura_Util

            Dim Linha As New Linhas_Grafico
            Linha.Texto = Valor_TL.ToString
            Linha.Altura_Linha = (Intervalo_Linha) / Pixel_TL_Grafico
            ' Inserting at the front puts the highest value first, so the vertical list reads top
            ' to bottom from largest to zero.
            Lista_Linhas.Insert(0, Linha)

            Valor_TL += Intervalo_Linha
            Altura_Linha += ((Intervalo_Linha) / Pixel_TL_Grafico)
        End While

        ' Bar heights use the same ratio as the gridlines, so a Saida of 1500 with 10 units per
        ' pixel is 150 px tall and lines up with the axis.
        For Each Item In Lista
            Item.Altura_Saida = (Item.Saida / Pixel_TL_Grafico)
            Item.Altura_Entrada = (Item.Entrada / Pixel_TL_Grafico)
        Next

        Itens_Vertical.ItemsSource = Lista_Linhas

        Grafico_Horizontal.ItemsSource = Lista

    End Sub

    ''' <summary>
    ''' Picks the gridline step from the largest value, e.g. 3000 gives 1000 and 75000 gives 10000.
    ''' Zero or negative values fail the first test and fall to 100, as do values from 100 up to
    ''' 999.
    ''' </summary>
    Private Function Determina_Intervalo(Maior_Valor As Decimal) As Integer
        If Maior_Valor > 0 AndAlso Maior_Valor < 100 Then
            Return 10
        ElseIf Maior_Valor < 1000 Then
            Return 100
        ElseIf Maior_Valor < 5000 Then
            Return 1000
        ElseIf Maior_Valor < 10000 Then
            Return 2000
        ElseIf Maior_Valor < 50000 Then
            Return 5000
        ElseIf Maior_Valor < 100000 Then
            Return 10000
        ElseIf Maior_Valor < 500000 Then
            Return 50000
        ElseIf Maior_Valor < 1000000 Then
            Return 100000
        ElseIf Maior_Valor < 5000000 Then
            Return 500000
        ElseIf Maior_Valor < 10000000 Then
            Return 2000000
        ElseIf Maior_Valor < 100000000 Then
            Return 20000000
        ElseIf Maior_Valor < 1000000000 Then
            Return 200000000
        Else
            Return 1000000000
        End If
    End Function


    ''' <summary>
    ''' One row of the vertical axis: its pixel height and the value label shown for it.
    ''' </summary>
    Public Class Linhas_Grafico
        Public Property Altura_Linha As Double
        Public Property Texto As String
    End Class

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' Marks the event as handled here so this screen owns the error and result display.
        e.Handled = True

        ' Reset before any outcome, so after an error or an empty result the list stays empty.
        Lista_Final = New List(Of Grupo_Barras)
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            ' Hides the chart and print button and shrinks the screen back when the search failed.
            Seta_Visibilidade_Grafico(False)
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            Exit Sub
        End If

        If Controlador.Lista.Count = 0 Then
            ' No rows at all: the overlay is hidden first and the message shown from its callback.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não existem informações para o período selecionado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False), False, Nothing)
            Seta_Visibilidade_Grafico(False)

            Exit Sub
        End If

        ' Always produces eight months starting at Data_Inicial, which must have a value;
        ' AddMonths moves the year too, so starting in November gives November, December, then
        ' January to June of the next year.
        For Cont As Integer = 0 To 7

            Dim Data_Atual As Date = Controlador.Data_Inicial.Value.AddMonths(Cont)

            Dim Mes As Integer = Data_Atual.Month
            Dim Ano As Integer = Data_Atual.Year

            ' Takes the first record for that month and year; any further records for the same
            ' month are ignored.
            Dim Item As Item_Relatorio_Comparativo_Vendas_Compras = (From R As Item_Relatorio_Comparativo_Vendas_Compras In Controlador.Lista Where R.Mes = Mes AndAlso R.Ano = Ano).FirstOrDefault

            ' Months without data still get a group with zero bars, keeping the eight columns in
            ' place.
            If Item Is Nothing Then
                Lista_Final.Add(New Grupo_Barras With {.Entrada = 0, .Saida = 0, .Mes = Classe_Extenso.Mes_por_Extenso(Mes), .Ano = Ano})
            Else
                Lista_Final.Add(New Grupo_Barras With {.Entrada = Item.Valor_Entrada, .Saida = Item.Valor_Saida, .Mes = Classe_Extenso.Mes_por_Extenso(Mes), .Ano = Ano})
            End If
        Next

        ' The chart is made visible before it is built so that Monta_Relatorio reads real layout
        ' sizes, and the build runs only from the overlay's hide callback.
        Seta_Visibilidade_Grafico(True)
        Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Monta_Relatorio(Lista_Final), False, Nothing)

    End Sub

    Private Sub Seta_Visibilidade_Grafico(Mostra As Boolean)

        ' Printing is offered only while a chart is shown.
        BtnImprimir.Visibility = If(Not Mostra, Visibility.Collapsed, Visibility.Visible)

        Grafico.Visibility = If(Not Mostra, Visibility.Collapsed, Visibility.Visible)

        Dim Tela As FrameworkElement = Me

        ' Animates to 220 high when hiding and 530 when showing; the completion callback then sets
        ' the height and minimum height to 530.
        Animar_Altura(Tela, Tela.ActualHeight, If(Not Mostra, 220, 530), Nothing, 100, 0, Sub()
                                                                                              Tela.Height = 530
                                                                                              Tela.MinHeight = 530
                                                                                          End Sub, True)

        ' Same pattern for width: 550 when hiding, 700 when showing, with the callback setting
        ' width and minimum width to 700.
        Animar_Largura(Tela, Tela.ActualWidth, If(Not Mostra, 550, 700), Nothing, 100, 0, Sub()
                                                                                             Tela.Width = 700
                                                                                             Tela.MinWidth = 700
                                                                                         End Sub, True)

    End Sub

    ''' <summary>
    ''' The controller is set as DataContext after InitializeComponent, so the XAML bindings resolve
    ''' against it.
    ''' </summary>
    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.DataContext = Controlador


    End Sub

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa
        ' Opens the filial selection, passing the current text of Busca_Filial as the starting
        ' search.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", cboMes, Nothing, Busca_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(70, 10, 70, 10), Busca_Filial, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
        ' The selection screen opened above is found among Tela_Raiz's children by its exact
        ' generic type; if none is found the host size is left alone.
        Dim Tela As Tela_Busca_Basicos(Of S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais) = (From telas As UIElement In Tela_Raiz.Children Where telas.GetType Is GetType(Tela_Busca_Basicos(Of S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais)) Select telas).FirstOrDefault
        If Tela IsNot Nothing Then
            Dim Janela As Window = Janela_Responsavel
            Dim Tela_Atual As FrameworkElement = Me
            ' Target size is a fixed 300 by 520 plus the search screen's padding on each axis.
            Dim Altura_Alvo As Decimal = 300 + (Tela.Padding.Top + Tela.Padding.Bottom)
            Dim Largura_Alvo As Decimal = 520 + (Tela.Padding.Right + Tela.Padding.Left)
            ' When the search closes, the host animates back to Tela_Raiz's minimum height and
            ' width.
            AddHandler Tela.Unloaded, Sub()
                                          Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub() Tela_Atual.Height = Tela_Raiz.MinHeight, True)
                                          Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub() Tela_Atual.Width = Tela_Raiz.MinWidth, True)
                                      End Sub
            ' While the search is open, the host grows to fit it. The outer window is resized only
            ' when it is a JaltaRioJanela_Host.
            AddHandler Tela.Loaded, Sub()
                                        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Altura_Alvo, Nothing, 100, 0, Sub()
                                                                                                                               Tela_Atual.Height = Altura_Alvo
                                                                                                                               If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                                                   Janela.Width = Largura_Alvo
                                                                                                                               End If
                                                                                                                           End Sub, False)
                                        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Largura_Alvo, Nothing, 100, 0, Sub()
                                                                                                                               Tela_Atual.Width = Largura_Alvo
                                                                                                                               If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                                                   Janela.Height = Altura_Alvo
                                                                                                                               End If
                                                                                                                           End Sub, False)
                                    End Sub

        End If
    End Sub

    Private Sub BtnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles BtnImprimir.Click
        ' A local overlay separate from the shared field, so printing does not interfere with the
        ' generate flow.
        Dim Tela_Espera = New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Async Sub()
                                                                                                   ' BeginInvoke defers the capture to the dispatcher
                                                                                                   ' after the overlay is gone, so the screenshot does
                                                                                                   ' not include it.
                                                                                                   Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Me.Dispatcher.BeginInvoke(Sub()
                                                                                                                                                                               Try
                                                                                                                                                                               S9_Classes.Relatorio.Retorno_Foco = BtnImprimir
                                                                                                                                                                               ' TransformToDevice holds the display scale;
                                                                                                                                                                               ' multiplying by 96 gives the DPI, e.g. a 1.25 scale
                                                                                                                                                                               ' gives 120 for both axes.
                                                                                                                                                                               Dim Margem_Grafico = PresentationSource.FromVisual(Grafico).CompositionTarget.TransformToDevice
                                                                                                                                                                               Dim largura_Dispositivo = Margem_Grafico.M11 * 96
                                                                                                                                                                               Dim altura_Dispositivo = Margem_Grafico.M22 * 96
                                                                                                                                                                               ' Captures the visible chart at that DPI and wraps
                                                                                                                                                                               ' the stream as an image for the report.
                                                                                                                                                                               Dim Tela_Gradico As IO.MemoryStream = Funcoes.Auxiliar_ScreenShot.Gera_Stream_ScreenShot(Grafico, largura_Dispositivo, altura_Dispositivo)
                                                                                                                                                                               Dim Imagem As System.Drawing.Image = System.Drawing.Image.FromStream(Tela_Gradico)
                                                                                                                                                                               ' The report gets the same list the chart was built
                                                                                                                                                                               ' from, so it matches what is on screen.
                                                                                                                                                                               Controlador.Abrir_Relatorio(Imagem, Lista_Final)
                                                                                                                                                                               Catch Excec_Relatorio As Exception
                                                                                                                                                                                   ' Report errors are caught inside the deferred
                                                                                                                                                                                   ' callback and shown with focus returned to the
                                                                                                                                                                                   ' print button.
                                                                                                                                                                                   Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Excec_Relatorio.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, BtnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
                                                                                                                                                                               End Try
                                                                                                                                                                           End Sub), False, Nothing)
                                                                                               End Sub, Nothing, True, Nothing)


        Dim Mensagem_Log = "Imprimiu relatório"


        ' Logs the print action once the overlay has been started, so the entry does not depend on
        ' the report opening successfully.
        Call S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Relatórios,
                                          S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Rel_Comparativo_Vendas_Compras,
                                          S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Impressao, Mensagem_Log)
    End Sub

End Class
