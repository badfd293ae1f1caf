' Drives a dockable screen that prints a cash register report. Its controls bind to Controlador,
' which is set as the DataContext. A print, from the button or Ctrl+P, disables the button, shows
' a waiting spinner and calls Controlador.Pesquisar_Caixa. Validation exceptions from that call
' put an error on the matching field and show a dialog. On success Controlador raises
' Pesquisa_Concluida, whose handler calls Imprimir, hides the spinner and re-enables the button.
' Branch and cash register lookups open search screens and write the chosen entity into the
' controller's detail objects; the search-screen handlers size the screen to 480 by 310 with
' animations.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports S9_Ambiente

Public Class Tela_Rel_Caixa
    Inherits JaltaRioTela_Acoplavel

#Region " Objetos "
    ''' <summary>
    ''' Controller behind every binding on the screen; _Controlador, used further down, is the same
    ''' object.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Caixa_Relatorio

    Private WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
    Private WithEvents _Busca_Basico_Caixas As Tela_Busca_Basicos(Of Caixas, Caixas)

    ''' <summary>
    ''' Duration passed to every resize and fade animation in this class.
    ''' </summary>
    Private Tempo As Decimal = 100

#End Region

    ''' <summary>
    ''' Control that failed validation last; dialogs get it as the element to return focus to. It
    ''' keeps its value between clicks, so the generic error dialog reuses whatever an earlier
    ''' validation failure left there.
    ''' </summary>
    Private Objeto_Foco As Object
    ''' <summary>
    ''' Spinner created on each print attempt and hidden either by the error paths below or by
    ''' Controlador_Pesquisa_Concluida.
    ''' </summary>
    Private _Tela_Espera As Espera_Circular

#Region " Construtor "

    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent so the bindings declared in XAML resolve against
        ' Controlador.
        DataContext = Controlador
    End Sub

#End Region

#Region " Métodos "

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        '~~> Esse botão fica disabled durante a tentativa de execução para prevenir do usuário clicar diversas vezes 
        btnImprimir.IsEnabled = False
        Try
            '~~> Rotina que inicia o spinner de espera e bloqueia o usuário de acessar a tela.
            _Tela_Espera = New Espera_Circular
            Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            ' Clears errors left by an earlier attempt, so only the fields that fail this time are
            ' marked.
            Limpa_Mensagens_Erro(Me)

            '~~> Caso o usuário tenha selecionado "Por Período" e a versão não seja Corporate ou Plus.
            If Controlador.Rdb_Periodo AndAlso Not Ambiente.Seguranca.Habilita_Corporate Then
                ' The spinner is hidden at once here, unlike the catch blocks, and the button is
                ' re-enabled directly before leaving. Neither the log entry nor the search
                ' happens.
                Ocultar_Tela(_Tela_Espera, 300, 0, True, Nothing, False, Nothing)
                Dim Titulo = "Atenção"
                Dim Mensagem = "A opção 'Por Período' é exclusiva das versões Corporate / Corporate Plus."
                Dim Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, btnImprimir, False, "", True, False)
                btnImprimir.IsEnabled = True
                Exit Sub
            End If

            ' The log entry is written before validation, so a print attempt that fails validation
            ' is still logged.
            Dim Mensagem_Log = "Imprimiu relatório - " + Ler_Nome(Controlador.Tipo_Relatorio)
            Log.Log.Escrever(
                Log.[Enum].Modulo.CAIXA,
                Log.[Enum].Telas.REL,
                Log.[Enum].Acao_INTERMEDIARIO.IMPRIMIR,
                Mensagem_Log
            )

            ' Throws Campo_Obrigatorio_Branco or Campo_Incorreto when a field is invalid. On
            ' success the spinner is not hidden here: Controlador_Pesquisa_Concluida hides it
            ' after printing.
            Controlador.Pesquisar_Caixa()

        Catch ex As Campo_Obrigatorio_Branco
            ' Maps the field name carried by the exception to its control, so the error text
            ' appears beside it and focus returns there. "Data" and "Data Inicial" both map to
            ' Dtp_Data because its label switches between those names.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Objeto_Foco = Filial
                    ' Unlike the other fields, the Filial error is queued on the dispatcher, so it
                    ' is applied after this handler finishes rather than at once.
                    Dispatcher.BeginInvoke(New UiCallback(Sub() Filial.Mensagem_Erro = ex.Message))
                Case "Caixa"
                    Objeto_Foco = Caixa
                    Caixa.Mensagem_Erro = ex.Message
                Case "Data Inicial", "Data"
                    Objeto_Foco = Dtp_Data
                    Dtp_Data.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Objeto_Foco = Dtp_Ate
                    Dtp_Ate.Mensagem_Erro = ex.Message
            End Select

            ' The dialog is shown and the button re-enabled only in the callback, that is, once
            ' the spinner has finished hiding.
            Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub()
                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                                                         btnImprimir.IsEnabled = True
                                                     End Sub, False, Nothing)
        Catch ex As Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Data Final"
                    ' An invalid final date is marked on the initial date field.
                    ' Dtp_Ate_Data_Selecionada_Changed clears that mark when the final date
                    ' changes.
                    Objeto_Foco = Dtp_Data
                    Dtp_Data.Mensagem_Erro = ex.Message

                    Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub()
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                                                                 btnImprimir.IsEnabled = True
                                                             End Sub, False, Nothing)
            End Select
        Catch ex As Exception
            ' Any other failure shows its message under the title "Erro" instead of "Atenção".
            Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub()
                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                                                         btnImprimir.IsEnabled = True
                                                     End Sub, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Last step of a successful print, raised by Controlador after Pesquisar_Caixa.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        ' Imprimir runs through the screen's dispatcher. The Finally block hides the spinner and
        ' re-enables the button even when Imprimir throws.
        Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                  Try
                                                      Controlador.Imprimir()
                                                  Finally
                                                      Ocultar_Tela(_Tela_Espera, 300, 0, True, Sub() btnImprimir.IsEnabled = True, False, Nothing)
                                                  End Try
                                              End Sub))
    End Sub

    Private Sub Tela_Rel_Caixa_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled by default and only keys other than Ctrl+P and Escape are passed on.
        e.Handled = True
        ' Reads the modifier state from the keyboard device at the moment of the key press, so
        ' either Ctrl key counts.
        Dim Control_Pressionado = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Control_Pressionado Then
                    ' Skipping the call while the button is disabled keeps Ctrl+P from starting a
                    ' second print while one is running.
                    If btnImprimir.IsEnabled Then
                        Call btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Call Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Caixa_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local persists across calls on the same instance. If Loaded fires again, the
        ' focus is left alone; only the first load puts the cursor on Filial.
        Static Jah_Carregada As Boolean = Nothing
        If Jah_Carregada Then Exit Sub

        Jah_Carregada = True
        Call Filial.Focus()
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Acoplar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        If TypeOf Janela_Responsavel Is JaltaRioJanela_Host Then
            ' When hosted in JaltaRioJanela_Host, the window cannot be resized.
            Janela_Responsavel.ResizeMode = Windows.ResizeMode.NoResize
        End If
    End Sub

    Private Sub cbo_Agrupamento_SelectionChanged() Handles cbo_Agrupamento.SelectionChanged
        ' Dates are taken from the database's clock, not the local machine's.
        Dim Data_Banco = Controlador.MSSQL_GetDate()

        '~~> Caso tenha selecionado a opção "Por Período", haverá preenchimento automático do campo "Data Inicial" com a data do primeiro 
        '~~> dia do mês, e "Data Final" com a data atual do banco.
        If cbo_Agrupamento.SelectedIndex = 1 Then
            LabelData.Text = "Data Inicial"

            ' Example: if the database date falls on the 17th of a month, Data_De becomes the 1st
            ' of that month and Data_Ate the full database value.
            Controlador.Data_De = New DateTime(Data_Banco.Year, Data_Banco.Month, 1)
            Controlador.Data_Ate = Data_Banco
        Else
            LabelData.Text = "Data"
            ' Keeps only the date part of the database value, dropping the time. Data_Ate is left
            ' as it was.
            Controlador.Data_De = New DateTime(Data_Banco.Year, Data_Banco.Month, Data_Banco.Day)
        End If
    End Sub

    Private Sub Tela_Rel_Caixa_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Swallows double-clicks on the control button bar in the preview phase, before they reach
        ' the bar or its children.
        e.Handled = True
    End Sub

    Private Sub Dtp_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Ate.Data_Selecionada_Changed
        ' Only acts when an error is showing, as after Campo_Incorreto for "Data Final", and
        ' clears the warning text along with it.
        If Not String.IsNullOrEmpty(Dtp_Data.Mensagem_Erro) Then
            Dtp_Data.Mensagem_Erro = ""
            Dtp_Data.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial.Clicou_Lupa
        ' Opens the branch search seeded with the typed text. Caixa is passed as the control that
        ' follows the branch field.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Caixa, Nothing, Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 10), Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Caixa_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Caixa.Clicou_Lupa
        If Not String.IsNullOrEmpty(Filial.Text) Then
            ' The typed branch code becomes the key for the lookup. An empty field gives 0.
            _Controlador.Detalhe_Filial.Valor_Chave = CInt(Filial.Text)
        Else
            _Controlador.Detalhe_Filial.Valor_Chave = 0
        End If

        ' The control that follows the cash register field: the grouping combo normally, or the
        ' date picker for the two report types that are filtered by value.
        Dim Tela As Object = cbo_Agrupamento
        If Controlador.Tipo_Relatorio = Enumerador.Relatorios.Tipo_Relatorio_Caixa.POR_VALOR_DATA_INICIAL_OU_PERIODO _
            OrElse Controlador.Tipo_Relatorio = Enumerador.Relatorios.Tipo_Relatorio_Caixa.POR_VALOR_DATA_FINAL Then
            Tela = Dtp_Data
        End If

        '~~> Caso a Filial nao tenha sido preenchida, exibe mensagem de alerta. Caso contrário, faz a busca de "Caixas".
        If _Controlador.Detalhe_Filial.Valor_Salvar = 0 Then
            Filial.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
            ' The dialog's callback gives focus back to Filial.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Filial' deve ser preenchido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() Filial.Focus(), "", TextAlignment.Center, False, True, False)
        Else
            Dim Filial As Integer = CInt(_Controlador.Detalhe_Filial.Valor_Salvar)
            _Controlador.Detalhe_Caixa.Selecionar(Tela_Raiz, Tela_Em_Si, "Caixas - Busca", Tela, Nothing, Caixa.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 10), Caixa, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
        End If
    End Sub

    Private Sub _Busca_Basico_Filiais_Fechou_Janela() Handles _Busca_Basico_Filiais.Fechou_Janela
        ' These minimum sizes are the target dimensions for the animations below and for the final
        ' fixed sizes.
        Me._Busca_Basico_Filiais.MinHeight = 310
        Me._Busca_Basico_Filiais.MinWidth = 480

        Dim Janela = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        '~~> Animação de saída.
        Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, Tempo, 0,
                      Sub()
                          Tela.Height = Me._Busca_Basico_Filiais.MinHeight
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = Me._Busca_Basico_Filiais.MinWidth
                          End If
                      End Sub, False)
        ' Runs alongside the height animation. When it ends, it fades the search screen in from
        ' opacity 0, fixes the screen width at 480 and, if hosted, sets the window height to 310.
        Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, Tempo, 0,
                       Sub()
                           Me._Busca_Basico_Filiais.Opacity = 0
                           Extensoes_Opacidade.Exibir(Me._Busca_Basico_Filiais, Tempo, 0, Nothing, True)
                           Tela.Width = Me._Busca_Basico_Filiais.MinWidth
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = Me._Busca_Basico_Filiais.MinHeight
                           End If
                       End Sub, False)
    End Sub

    ''' <summary>
    ''' A Nothing list, meaning no selection, skips the writes, but the resize still runs. Only the
    ''' first entity of the list is used, so the list must not be empty.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Selecionou_Entidade(Entidades_Selecionada As List(Of Filiais)) Handles _Busca_Basico_Filiais.Selecionou_Entidade
        If Not Entidades_Selecionada Is Nothing Then
            ' Desabilita_Buscas is set to True for the three value writes and restored to False
            ' right after them.
            _Controlador.Detalhe_Filial.Desabilita_Buscas = True
            _Controlador.Detalhe_Filial.Valor_Salvar = Entidades_Selecionada.First.Ordem
            _Controlador.Detalhe_Filial.Valor_Chave = Entidades_Selecionada.First.Codigo
            _Controlador.Detalhe_Filial.Valor_Detalhe = Entidades_Selecionada.First.Nome
            _Controlador.Detalhe_Filial.Desabilita_Buscas = False
        End If

        Me._Busca_Basico_Filiais.MinHeight = 310
        Me._Busca_Basico_Filiais.MinWidth = 480

        Dim Janela = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        '~~> Animação de saída.
        Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, Tempo, 0,
                      Sub()
                          Tela.Height = Me._Busca_Basico_Filiais.MinHeight
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = Me._Busca_Basico_Filiais.MinWidth
                          End If
                      End Sub, False)
        Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, Tempo, 0,
                       Sub()
                           Me._Busca_Basico_Filiais.Opacity = 0
                           Extensoes_Opacidade.Exibir(Me._Busca_Basico_Filiais, Tempo, 0, Nothing, True)
                           Tela.Width = Me._Busca_Basico_Filiais.MinWidth
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = Me._Busca_Basico_Filiais.MinHeight
                           End If
                       End Sub, False)
    End Sub

    Private Sub _Busca_Basico_Caixas_Fechou_Janela() Handles _Busca_Basico_Caixas.Fechou_Janela
        ' Same resize and fade sequence as for the branch search, applied to the cash register
        ' search screen.
        Me._Busca_Basico_Caixas.MinHeight = 310
        Me._Busca_Basico_Caixas.MinWidth = 480

        Dim Janela = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        '~~> Animação de saída.
        Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(_Busca_Basico_Caixas.MinHeight), Nothing, Tempo, 0,
                      Sub()
                          Tela.Height = Me._Busca_Basico_Caixas.MinHeight
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = Me._Busca_Basico_Caixas.MinWidth
                          End If
                      End Sub, False)
        Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Me._Busca_Basico_Caixas.MinWidth), Nothing, Tempo, 0,
                       Sub()
                           Me._Busca_Basico_Caixas.Opacity = 0
                           Extensoes_Opacidade.Exibir(Me._Busca_Basico_Caixas, Tempo, 0, Nothing, True)
                           Tela.Width = Me._Busca_Basico_Caixas.MinWidth
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = Me._Busca_Basico_Caixas.MinHeight
                           End If
                       End Sub, False)
    End Sub

    Private Sub _Busca_Basico_Caixas_Selecionou_Entidade(Entidades_Selecionada As List(Of Caixas)) Handles _Busca_Basico_Caixas.Selecionou_Entidade
        ' Fills the cash register detail from the first selected entity in the same way as the
        ' branch selection does. A Nothing list skips only the writes, not the resize that
        ' follows.
        If Not Entidades_Selecionada Is Nothing Then
            _Controlador.Detalhe_Caixa.Desabilita_Buscas = True
            _Controlador.Detalhe_Caixa.Valor_Salvar = Entidades_Selecionada.First.Ordem
            _Controlador.Detalhe_Caixa.Valor_Chave = Entidades_Selecionada.First.Codigo
            _Controlador.Detalhe_Caixa.Valor_Detalhe = Entidades_Selecionada.First.Nome
            _Controlador.Detalhe_Caixa.Desabilita_Buscas = False
        End If
        Me._Busca_Basico_Caixas.MinHeight = 310
        Me._Busca_Basico_Caixas.MinWidth = 480

        Dim Janela = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        '~~> Animação de saída.
        Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(_Busca_Basico_Caixas.MinHeight), Nothing, Tempo, 0,
                      Sub()
                          Tela.Height = Me._Busca_Basico_Caixas.MinHeight
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = Me._Busca_Basico_Caixas.MinWidth
                          End If
                      End Sub, False)
        Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(_Busca_Basico_Caixas.MinWidth), Nothing, Tempo, 0,
                       Sub()
                           Me._Busca_Basico_Caixas.Opacity = 0
                           Extensoes_Opacidade.Exibir(Me._Busca_Basico_Caixas, Tempo, 0, Nothing, True)
                           Tela.Width = Me._Busca_Basico_Caixas.MinWidth
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = Me._Busca_Basico_Caixas.MinHeight
                           End If
                       End Sub, False)
    End Sub

#End Region
End Class
