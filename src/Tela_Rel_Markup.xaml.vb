' A docked WPF screen gathers markup report settings through user controls taken from a slider
' menu, binds them to a report controller and prints the report. The constructor caches the
' controls, seeds the colour thresholds both in the controller's filters and in the text boxes,
' and then sets the DataContext. The print click clears old error marks and lets the controller
' build its final list. It then opens the report behind a circular wait animation and logs the
' action. Validation exceptions are mapped by field name to the control and tab to focus. Ctrl+P
' prints and Escape closes the screen.
Imports S9_Excecao
Imports S9_Funcoes
Imports System.Windows.Input
Imports S9_Classes
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados.Util.Log
Imports Enum_Modulo = S9_Classe_Dados.Util.Log.Enum.Modulo
Imports Enum_Telas = S9_Classe_Dados.Util.Log.Enum.Telas
Imports Enum_Acao_INTERMEDIARIO = S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO

Public Class Tela_Rel_Markup
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Declarações de propriedades, eventos e métodos"

#Region "Propriedades"
    ''' <summary>
    ''' Returns the colours control cached in the constructor, so callers share the instance the
    ''' screen validates and prints from.
    ''' </summary>
    Public ReadOnly Property UC_Cores As UC_Rel_Markup_Cores
        Get
            Return _UC_Rel_Cores
        End Get
    End Property

#End Region

#Region "Declarações"
    ''' <summary>
    ''' Cached once in the constructor so the catch blocks can point at their inner controls without
    ''' asking the slider menu again.
    ''' </summary>
    Dim _UC_Rel_Cores As UC_Rel_Markup_Cores
    Dim _UC_Rel_Markup_Geral As UC_Rel_Markup_Geral
    Dim _UC_Rel_Selecoes As UC_Rel_Markup_Geral

    ' Instanciação da classe que servirá de controladora
    Private WithEvents _Controlador As New S9_Classes.Classe_Markup_Relatorio

    ''' <summary>
    ''' The setter swaps the instance and WithEvents moves its handlers, but DataContext is not
    ''' reassigned here, so bindings keep the instance set in the constructor.
    ''' </summary>
    Public Property Controlador As S9_Classes.Classe_Markup_Relatorio
        Get
            Return _Controlador
        End Get
        Set(ByVal value As S9_Classes.Classe_Markup_Relatorio)
            _Controlador = value
        End Set
    End Property

#End Region

#End Region

#Region "Construtores"

#Region "Construtor padrao"

    Public Sub New()

        ' Esta chamada é obrigatória para o designer.
        Me.InitializeComponent()

        ' Instanciação dos UserControl que são utilizados, para não ficar instanciando sempre que as respectivas
        ' abas são selecionadas
        _UC_Rel_Cores = Slider_Menu.Retorna_UserControl(Of UC_Rel_Markup_Cores)()
        _UC_Rel_Markup_Geral = Slider_Menu.Retorna_UserControl(Of UC_Rel_Markup_Geral)()
        _UC_Rel_Selecoes = Slider_Menu.Retorna_UserControl(Of UC_Rel_Markup_Geral)()

        ' Threshold defaults for the colour bands; Valor1 is not set here. These must match the
        ' text boxes below.
        Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Valor2 = 35
        Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Valor3 = 70
        Controlador.Controlador_Classe_Markup_Relatorio_Filtros.Valor4 = 100

        ' The text boxes show the same limits as the filters, 0, 35, 70 and 100, so the screen
        ' opens consistent with the controller.
        _UC_Rel_Cores.Recebe_Text1.Text = "0"
        _UC_Rel_Cores.Recebe_Text2.Text = "35"
        _UC_Rel_Cores.Recebe_Text3.Text = "70"
        _UC_Rel_Cores.Recebe_Text4.Text = "100"

        ' Set last so the bindings read the thresholds already seeded above.
        Me.DataContext = Controlador

    End Sub

#End Region

#End Region

#Region "Métodos"

#Region "Sub"

    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' The general tab is the fallback for the post-dialog slide when the exception's field
        ' name matches no case.
        Dim UC_Focar As UserControl = _UC_Rel_Markup_Geral

        Try

            ' Retira a mensagem de erro padrão
            Funcoes.Limpa_Mensagens_Erro(_UC_Rel_Cores)
            ' Error marks from a previous attempt are removed, so only the current failure stays
            ' highlighted.
            Funcoes.Limpa_Mensagens_Erro(_UC_Rel_Markup_Geral)
            Funcoes.Limpa_Mensagens_Erro(_UC_Rel_Selecoes)

            ' Validation happens here; a Campo_Obrigatorio_Branco or Campo_Incorreto thrown here
            ' skips printing and logging and lands in the matching catch.
            Controlador.Gera_Lista_Final()

            ' The checkbox and combo texts are captured now, on the UI thread, so edits made while
            ' the wait animation runs do not change this print.
            Dim impr_cores As Boolean = Controlador.Controlador_Classe_Markup_Relatorio_Filtros.chk_Cores
            Dim tabela1 As String = _UC_Rel_Markup_Geral.Cbo_Tabela1.Text
            Dim tabela2 As String = _UC_Rel_Markup_Geral.Cbo_Tabela2.Text

            Dim espera As New Espera_Circular

            ' The worker task only posts back to the Dispatcher, so Abrir_Relatorio_Markup runs on
            ' the UI thread while the wait screen is shown. Exceptions raised there occur in that
            ' callback, outside this Try.
            Modulo_Animacoes.Exibir_Tela(espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
                Async Sub()
                    Await Task.Run(
                        Sub()
                            Dispatcher.BeginInvoke(New UiCallback(
                                Sub()
                                    ' Set before the report opens so focus comes back to the print
                                    ' button when the report closes.
                                    Relatorio.Retorno_Foco = btnImprimir
                                    Controlador.Abrir_Relatorio_Markup(tabela1, tabela2, impr_cores)
                                End Sub))
                        End Sub)
                End Sub, Nothing, True, Nothing)

            ' Written as soon as Exibir_Tela returns, which can be before the report has actually
            ' opened.
            Dim Descricao = "Imprimiu relatório"

            Log.Escrever(Enum_Modulo.Cadastros, Enum_Telas.Tela_Rel_Markup,
                         Enum_Acao_INTERMEDIARIO.Click, Descricao)

        Catch excecao_validacao As Excecoes.Validacao.Campo_Obrigatorio_Branco

            Dim focar As Object = btnImprimir

            ' Blank required fields: the combos point to the general tab and the dates to
            ' _UC_Rel_Selecoes; an unmatched name keeps focus on btnImprimir.
            Select Case excecao_validacao.Nome_Campo
                Case "Tabela 1"
                    focar = _UC_Rel_Markup_Geral.Cbo_Tabela1
                    UC_Focar = _UC_Rel_Markup_Geral
                Case "Tabela 2"
                    focar = _UC_Rel_Markup_Geral.Cbo_Tabela2
                    UC_Focar = _UC_Rel_Markup_Geral
                Case "Data Inicial Cad"
                    focar = _UC_Rel_Markup_Geral.Prod_Serv_Dtp_Inicial
                    UC_Focar = _UC_Rel_Selecoes
                Case "Data Final Cad"
                    focar = _UC_Rel_Markup_Geral.Prod_Serv_Dtp_Final
                    UC_Focar = _UC_Rel_Selecoes
                Case "Data Inicial Alt"
                    focar = _UC_Rel_Markup_Geral.Dt_Alteracao_Inicial
                    UC_Focar = _UC_Rel_Selecoes
                Case "Data Final Alt"
                    focar = _UC_Rel_Markup_Geral.Dt_Alteracao_Final
                    UC_Focar = _UC_Rel_Selecoes
            End Select

            ' focar is typed Object, so Mensagem_Erro is resolved by late binding on whatever
            ' control was chosen.
            focar.Mensagem_Erro = excecao_validacao.Message

            Dim bar = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", excecao_validacao.Message, Nothing, Nothing, False, "",
                                  Tamanhos_Dialogo_Modal.Medio, Nothing, focar, False, "", True, False)

            If bar IsNot Nothing Then

                ' Only after the user closes the dialog does the slider move to the owning tab and
                ' focus the faulty control.
                AddHandler bar.Dialogo_Concluido,
                    Sub(d, args)

                        Slider_Menu.Seleciona_UserControl(UC_Focar, focar)

                    End Sub

            End If

        Catch excecao_validacao As Excecoes.Validacao.Campo_Incorreto

            Dim focar As Object = btnImprimir

            ' Invalid values: the four colour limits go to the colours tab, while dates and Tabela
            ' 2 go to the general tab.
            Select Case excecao_validacao.Nome_Campo
                Case "Valor 1"
                    focar = _UC_Rel_Cores.Text1
                    UC_Focar = _UC_Rel_Cores
                Case "Valor 2"
                    focar = _UC_Rel_Cores.Text2
                    UC_Focar = _UC_Rel_Cores
                Case "Valor 3"
                    focar = _UC_Rel_Cores.Text3
                    UC_Focar = _UC_Rel_Cores
                Case "Valor 4"
                    focar = _UC_Rel_Cores.Text4
                    UC_Focar = _UC_Rel_Cores
                Case "Data Inicial Cad"
                    focar = _UC_Rel_Markup_Geral.Prod_Serv_Dtp_Inicial
                    UC_Focar = _UC_Rel_Markup_Geral
                Case "Data Final Cad"
                    focar = _UC_Rel_Markup_Geral.Prod_Serv_Dtp_Final
                    UC_Focar = _UC_Rel_Markup_Geral
                Case "Data Inicial Alt"
                    focar = _UC_Rel_Markup_Geral.Dt_Alteracao_Inicial
                    UC_Focar = _UC_Rel_Markup_Geral
                Case "Data Final Alt"
                    focar = _UC_Rel_Markup_Geral.Dt_Alteracao_Final
                    UC_Focar = _UC_Rel_Markup_Geral
                Case "Tabela 2"
                    focar = _UC_Rel_Markup_Geral.Cbo_Tabela2
                    UC_Focar = _UC_Rel_Markup_Geral
            End Select

            focar.Mensagem_Erro = excecao_validacao.Message

            Dim bar = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", excecao_validacao.Message, Nothing, Nothing, False, "",
                                  Tamanhos_Dialogo_Modal.Medio, Nothing, focar, False, "", True, False)


            If bar IsNot Nothing Then

                AddHandler bar.Dialogo_Concluido,
                    Sub(d, args)
                        Slider_Menu.Seleciona_UserControl(UC_Focar, focar)

                    End Sub

            End If

        Catch ex As Exception

            ' Any other error just shows its message, with focus returning to the print button.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Medio, Nothing, btnImprimir, Nothing, "", TextAlignment.Center,
                           False, True, False)

        End Try

    End Sub

    Private Sub Tela_Rel_Markup_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Assumes the key is consumed and releases it in each branch that does nothing, so other
        ' keys still reach child controls.
        e.Handled = True

        ' Masks the modifier flags so Ctrl+Shift+P also counts as Ctrl+P.
        Dim mc = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If mc Then

                    ' A disabled print button also disables the shortcut.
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

#Region "Loaded"

    Dim _isLoaded As Boolean

    Private Sub Tela_Rel_Markup_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the screen is reattached, so the host window is adjusted only
        ' the first time.
        If _isLoaded Then
            Exit Sub
        End If

        _isLoaded = True

        Dim janela As Window = Janela_Responsavel

        ' Only a JaltaRioJanela_Host window is locked against resizing. Other hosts keep their
        ' mode.
        If TypeOf janela Is JaltaRioJanela_Host Then
            janela.ResizeMode = ResizeMode.NoResize
        End If

    End Sub

#End Region

#Region "Tela no State de MoV"

    ' Não permite que no Modo de visão, de a opção de redimencionar a tela.
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Marking the preview event handled keeps the double-click from reaching the control
        ' buttons' own handling.
        e.Handled = True

    End Sub

#End Region

#End Region

#End Region

End Class
