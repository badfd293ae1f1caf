Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes
Imports S9_Ambiente
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados.Util

''' <summary>
''' Interaction logic for Tela_Rel_Produtos_Reservados.xaml
''' </summary>
Public Class Tela_Rel_Produtos_Reservados
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' WithEvents is required for the Handles clause on Pesquisa_Concluida below.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Produtos_Reservados_Relatorio

    ''' <summary>
    ''' One wait screen instance is reused for every print.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

#Region "Eventos Lupas"

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz,
                                              Tela_Em_Si,
                                              "Filiais - Busca",
                                              Dtp_Data_De,
                                              Nothing,
                                              Text_Filial.Text,
                                              Nothing,
                                              Nothing,
                                              Nothing,
                                              "",
                                              {"Nome", "Código"},
                                              Nothing,
                                              Nothing,
                                              Text_Filial,
                                              False, False,
                                              Ambiente.Estilo_Borda_Fundo_Modulos.Fundo_Interno,
                                              Nothing, 0, True, True, True, "")

        ' Only a child of Tela_Raiz of exactly this type matches, since derived types fail the
        ' GetType equality. If none is found, no resize handlers are attached and the screen keeps
        ' its size.
        Dim Tela As Tela_Busca_Basicos(Of Filiais, Filiais) =
            DirectCast((From telas As UIElement In Tela_Raiz.Children
                        Where telas.GetType() = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                        Select telas).FirstOrDefault(), Tela_Busca_Basicos(Of Filiais, Filiais))

        If Tela IsNot Nothing Then
            Dim HostWindow As Window = Janela_Responsavel
            Dim TargetElement As FrameworkElement = Me
            ' While the search screen is shown the screen grows to 392 by 508; the values are cast
            ' with CInt for the animations and CDbl for the final sizes.
            Dim TargetHeight As Decimal = 392
            Dim TargetWidth As Decimal = 508

            ' When the search screen unloads, the screen animates back to Tela_Raiz's minimum
            ' height and width, which are also set exactly once each animation ends.
            AddHandler Tela.Unloaded, Sub()
                                          Animar_Altura(TargetElement, CInt(TargetElement.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                        Sub()
                                                            TargetElement.Height = Tela_Raiz.MinHeight
                                                        End Sub, True)
                                          Animar_Largura(TargetElement, CInt(TargetElement.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                         Sub()
                                                             TargetElement.Width = Tela_Raiz.MinWidth
                                                         End Sub, True)
                                      End Sub

            AddHandler Tela.Loaded, Sub()
                                        Animar_Altura(TargetElement, CInt(TargetElement.ActualHeight), CInt(TargetHeight), Nothing, 100, 0,
                                                      Sub()
                                                          TargetElement.Height = CDbl(TargetHeight)
                                                          ' The host window is resized only when it is a
                                                          ' JaltaRioJanela_Host; any other window keeps its
                                                          ' size.
                                                          If TypeOf HostWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                                              HostWindow.Width = CDbl(TargetWidth)
                                                          End If
                                                      End Sub, False)
                                        Animar_Largura(TargetElement, CInt(TargetElement.ActualWidth), CInt(TargetWidth), Nothing, 100, 0,
                                                       Sub()
                                                           TargetElement.Width = CDbl(TargetWidth)
                                                           If TypeOf HostWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                                               HostWindow.Height = CDbl(TargetHeight)
                                                           End If
                                                       End Sub, False)
                                    End Sub
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Construtor inicial.
    ''' </summary>
    Sub New()
        InitializeComponent()
        ' Set after InitializeComponent so the bindings resolve against Controlador.
        DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Evento ao clicar para imprimir relátorios
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        'criação do controle a ser focado

        Dim Objeto_Foco As Object = btnImprimir

        ' The log entry is written only when Pesquisar_Produtos returns without throwing, so a
        ' print rejected by validation is never logged.
        Try
            Controlador.Pesquisar_Produtos()
            Dim Relatorio As String = "Imprimiu relatório - " & Controlador.Tipo_Relatorio.Ler_Nome
            Log.Escrever(Log.Enum.Modulo.Estoque, Log.Enum.Telas.Tela_Rel_Produtos_Reservados, Log.Enum.Acao_INTERMEDIARIO.Impresso, Relatorio)
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' Field names are matched as literal strings; an unlisted name still shows the dialog
            ' but leaves focus on the print button.
            Select Case ex.Nome_Campo
                Case "Imprimir"
                    Objeto_Foco = btnImprimir
                Case "Data Inicial"
                    Dtp_Data_De.Mensagem_Erro = ex.Message
                    Objeto_Foco = Dtp_Data_De
                Case "Data Final"
                    Dtp_Data_Ate.Mensagem_Erro = ex.Message
                    Objeto_Foco = Dtp_Data_Ate
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Text_Filial.Mensagem_Erro = ex.Message
                    Objeto_Foco = Text_Filial
            End Select
            'Exibição do dialogo
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Validacao.Campo_Corporate
            Select Case ex.Nome_Campo
                Case "Novo Código"
                    Objeto_Foco = cbo_Trocar
                    cbo_Trocar.Mensagem_Erro = ex.Message
            End Select
            'Exibição do dialogo
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Unexpected errors return focus to the start date.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Dtp_Data_De, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        'Marcamos o evento como finalizado, isso evita que outro evento na cadeia de eventos seja chamado
        'já tratamos o suficiente aqui dentro.
        e.Handled = True

        'Caso tenha erro, mostramos a mensagem e saimos do evento.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                           "Atenção", e.Exception.Message,
                           Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Media,
                           Nothing, Nothing,
                           Sub()
                               ' After the error dialog closes, focus moves to the next element
                               ' instead of a fixed control.
                               Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                           End Sub, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The wait screen is shown first, and the report runs in its callback, so it is visible
        ' while the report is prepared.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
                    Async Sub()
                        'Fixamos que é uma async void para que a tela continue de alguma forma ativa
                        'enquanto o relatório vai processando por trás dos panos
                        'Isso é prevenir que o relatório roda de forma totalmente paralela
                        'ao processo das telas. E aqui chamamos uma sub para rodar.
                        Await Task.Run(Sub()
                                           'Usamos um call back, que roda um dispatcher, já que esta rotina acima
                                           'é executada em outra thread. Para mudar uma tela é preciso ser pela main thread (dispatcher)
                                           'chamamos o dispatcher e assim a rotina abaixo é executada na main thread novamente.
                                           Me.Dispatcher.BeginInvoke(
                                               Sub()
                                                   'Usamos o um try catch para pegar algum erro entre esta transição
                                                   'Não que me tenha acontecido, mas deve ser tratado, erros de rede
                                                   'são complicadissimos quando são pegos nessa chamada assincrona entre threads
                                                   'entre o log out da tela e o fim do processamento do relatório.
                                                   Try
                                                       ' Task.Run only posts this block back to the
                                                       ' dispatcher, so building the query and opening the
                                                       ' report run on the UI thread, and the Await
                                                       ' completes once the post is queued, not when the
                                                       ' report ends.
                                                       Dim Query = Controlador.Monta_Query_Sub()
                                                       ' Set before Abrir_Relatorios so the value is in
                                                       ' place when the report opens.
                                                       Relatorio.Retorno_Foco = btnImprimir
                                                       Controlador.Abrir_Relatorios(Query)
                                                   Catch ex As Exception
                                                       Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "",
                                                                      Tamanhos_Dialogo_Modal.Media, Nothing, Dtp_Data_De, Nothing, "", TextAlignment.Center, False, True, False)
                                                   End Try
                                               End Sub)
                                       End Sub)
                    End Sub, Nothing, True, Nothing)

    End Sub


    'shorcuts do teclado
    Private Sub Tela_Rel_Produtos_Reservados_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys start as handled and are released below when not used here, so they keep bubbling
        ' to other handlers.
        e.Handled = True
        ' Only Control is tested, so Ctrl+Shift+P also prints.
        Dim bControl As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key
            Case Key.P
                If bControl Then
                    ' Ctrl+P on a disabled button is still swallowed without printing.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    'Evento para quando a tela é criada inicialmente
    Private Sub Tela_Rel_Produtos_Reservados_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded fires again whenever the screen re-enters the visual tree; this Static flag, kept
        ' per instance, makes the initial focus happen only on the first load.
        Static _hasLoaded As Boolean

        If _hasLoaded Then Exit Sub
        _hasLoaded = True

        ' The branch field gets first focus only when Habilita_Corporate is on; otherwise the
        ' print button does.
        If Ambiente.Seguranca.Habilita_Corporate Then
            Text_Filial.Focus()
        Else
            btnImprimir.Focus()
        End If

    End Sub

    'Torna cabecalho indismovel
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Handling the preview event stops the double-click before it reaches the header or its
        ' children.
        e.Handled = True
    End Sub

    Private Sub Dtp_Data_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Data_Ate.Data_Selecionada_Changed
        ' Picking an end date clears the start date's error and warning; the end date's own error
        ' message is left as it is.
        If Not String.IsNullOrEmpty(Dtp_Data_De.Mensagem_Erro) Then
            Dtp_Data_De.Mensagem_Erro = ""
            Dtp_Data_De.Mensagem_Atencao = ""
        End If
    End Sub

End Class
