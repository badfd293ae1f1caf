' Runs a dockable screen that collects profitability filters in two slider-menu user controls and
' prints a grouped profitability report. The controller is shared as the data context, so the
' controls' bindings fill the same object that the print action searches with. Printing shows a
' waiting overlay, asks the controller to search and writes a log entry. The report opens only
' when the controller raises its search-completed event, which hides the overlay first. Validation
' exceptions from the search are matched by field name to the control that owns the field, which
' receives the message and is selected in the slider menu from the dialog callback.
Imports System.ComponentModel
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Funcoes
Imports S9_Excecao
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports System.Windows
Imports System.Windows.Controls

Public Class Tela_Rel_Lucratividade_Agrupada
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region " Variaveis "

    ''' <summary>
    ''' Both panels are fetched from the slider menu in the constructor, so they refer to the
    ''' instances actually shown there; the print error handlers write messages into their child
    ''' controls.
    ''' </summary>
    Public ReadOnly Property UC_Rel_Lucratividade_Agrupada_Geral As UC_Rel_Lucratividade_Agrupada_Geral
    Public ReadOnly Property UC_Rel_Lucratividade_Agrupada_Filtros As UC_Rel_Lucratividade_Agrupada_Filtros

    ''' <summary>
    ''' WithEvents is what lets Controlador_Pesquisa_Concluida react to the search finishing; the
    ''' same instance also becomes the DataContext.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Lucratividade_Relatorio
    ''' <summary>
    ''' A single overlay instance is reused. It is shown at the start of each print and hidden
    ''' either by the completion handler or by whichever catch block runs.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

#End Region

#Region " CODIGO COMUM A TODAS AS TELAS "


    Public Sub New()

        InitializeComponent()

        ' This must follow InitializeComponent, because Slider_Menu only exists once the XAML has
        ' been loaded.
        _UC_Rel_Lucratividade_Agrupada_Geral = Slider_Menu.Retorna_UserControl(Of UC_Rel_Lucratividade_Agrupada_Geral)()
        _UC_Rel_Lucratividade_Agrupada_Filtros = Slider_Menu.Retorna_UserControl(Of UC_Rel_Lucratividade_Agrupada_Filtros)()


        DataContext = Controlador

    End Sub

    ''' <summary>
    ''' Parameterless so that the Ctrl+P handler can call it directly. On success the overlay stays
    ''' visible until Pesquisa_Concluida hides it, while every catch block hides it itself.
    ''' UIElement_Foco starts as the general panel, so cases that only set Elemento_Foco select a
    ''' control inside that panel.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles BtnImprimir.Click
        Dim Elemento_Foco As Controls.Control = Nothing
        Dim UIElement_Foco As UserControl = Nothing
        UIElement_Foco = UC_Rel_Lucratividade_Agrupada_Geral
        Limpa_Mensagens_Erro(Me)
        Try

            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)

            Controlador.Pesquisar()

            Dim Obs_Log As String = "Imprimiu relatório"
            Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.SISTEMA, S9_Classe_Dados.Util.Log.Enum.Telas.RELATORIO_PRODUTO_LUCRATIVIDADE_AGRUPADA, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.RELATORIO, Obs_Log)

            exit Sub
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' Field names not listed here leave Elemento_Foco as Nothing, so the dialog callback
            ' selects the panel with no specific element.
            Select Case ex.Nome_Campo
                Case "Filial"
                    UIElement_Foco = UC_Rel_Lucratividade_Agrupada_Geral
                    Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Geral.Text_Filial
                    UC_Rel_Lucratividade_Agrupada_Geral.Text_Filial.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Geral.DatePicker_Data_Inicial
                    UC_Rel_Lucratividade_Agrupada_Geral.DatePicker_Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Geral.DatePicker_Data_Final
                    UC_Rel_Lucratividade_Agrupada_Geral.DatePicker_Data_Final.Mensagem_Erro = ex.Message
                Case "Tabela de Custo" : Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Geral.cbo_Tabela : UC_Rel_Lucratividade_Agrupada_Geral.cbo_Tabela.Mensagem_Erro = ex.Message
            End Select

            ' The lambda given here selects UIElement_Foco and Elemento_Foco in the slider menu;
            ' the variables are captured, so it uses the values set by the Select Case above.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO, Nothing, Nothing,
                           Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(UIElement_Foco, Elemento_Foco), "", TextAlignment.Center, False, True, False)


            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        Catch ex As Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Filial Acesso" : Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Geral.Text_Filial : UC_Rel_Lucratividade_Agrupada_Geral.Text_Filial.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO, Nothing, Nothing,
                           Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(UIElement_Foco, Elemento_Foco), "", TextAlignment.Center, False, True, False)


            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        Catch ex As Validacao.Campo_Corporate
            Select Case ex.Nome_Campo
                Case "Fornecedor" : UIElement_Foco = UC_Rel_Lucratividade_Agrupada_Geral : Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Geral.Text_Fornecedor : UC_Rel_Lucratividade_Agrupada_Geral.Text_Fornecedor.Mensagem_Erro = ex.Message
                ' CMV and, further down, CMMV only receive focus; no Mensagem_Erro is set on them,
                ' so the dialog text is the only error shown.
                Case "Custo Momento Venda" : UIElement_Foco = UC_Rel_Lucratividade_Agrupada_Geral : Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Geral.CMV
                Case "Fabricante" : UIElement_Foco = UC_Rel_Lucratividade_Agrupada_Filtros : Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Filtros.Busca_Fabricante : UC_Rel_Lucratividade_Agrupada_Filtros.Busca_Fabricante.Mensagem_Erro = ex.Message
                Case "Pesquisa 1" : UIElement_Foco = UC_Rel_Lucratividade_Agrupada_Filtros : Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Filtros.Text_Pesquisa1 : UC_Rel_Lucratividade_Agrupada_Filtros.Text_Pesquisa1.Mensagem_Erro = ex.Message
                Case "Pesquisa 2" : UIElement_Foco = UC_Rel_Lucratividade_Agrupada_Filtros : Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Filtros.Text_Pesquisa2 : UC_Rel_Lucratividade_Agrupada_Filtros.Text_Pesquisa2.Mensagem_Erro = ex.Message
                Case "Pesquisa 3" : UIElement_Foco = UC_Rel_Lucratividade_Agrupada_Filtros : Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Filtros.Text_Pesquisa3 : UC_Rel_Lucratividade_Agrupada_Filtros.Text_Pesquisa3.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO, Nothing, Nothing,
                           Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(UIElement_Foco, Elemento_Foco), "", TextAlignment.Center, False, True, False)


            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        Catch ex As Validacao.Campo_Corporate_Plus
            Select Case ex.Nome_Campo
                Case "Custo Medio Momento Venda" : UIElement_Foco = UC_Rel_Lucratividade_Agrupada_Geral : Elemento_Foco = UC_Rel_Lucratividade_Agrupada_Geral.CMMV
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO, Nothing, Nothing,
                           Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(UIElement_Foco, Elemento_Foco), "", TextAlignment.Center, False, True, False)


            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        Catch ex As Exception

            ' Unexpected errors get an "Erro" title and no slider callback. Elemento_Foco is still
            ' Nothing at this point because nothing before the search assigns it.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                           "Erro",
                           ex.Message,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.MEDIO,
                           Nothing,
                           Elemento_Foco,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)

            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        End Try

    End Sub


    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        ' The key is marked handled up front, and each branch that does not consume it resets
        ' Handled to False so the event keeps routing.
        e.Handled = True

        ' The Ctrl state is read from the primary keyboard device rather than from the event
        ' arguments; a bit mask is used so that other held modifiers do not block the match.
        Dim ctrl_down = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                If ctrl_down Then
                    ' Checking IsEnabled keeps the shortcut from printing while the button is
                    ' disabled.
                    If BtnImprimir.IsEnabled Then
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

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        'Desabilita o double click do botão de acoplar/desacoplar, uma vez que isto poderia fechar a tela.
        e.Handled = True
    End Sub

#End Region

    Private Sub Tela_Estoque_Relatorio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag survives between calls, so focus is moved to the filial field only on
        ' the first Loaded. Loaded can fire again whenever the screen is added back to the visual
        ' tree.
        Static Focus As Boolean = False

        If Focus = True Then Exit Sub
        Focus = True

        UC_Rel_Lucratividade_Agrupada_Geral.Text_Filial.Focus()
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Opening the report is passed as the callback of Ocultar_Tela, so it is tied to the
        ' overlay being hidden rather than called straight from the event.
        Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Controlador.Abrir_Relatorio(), False, Nothing)
    End Sub

    Private Sub B_Ajuda_Rel_Lucratividade_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Rel_Lucratividade.MouseUp
        ' The Static reference keeps a single help popup. A new one is created only when none
        ' exists yet or the previous one reports Fechado, so repeated clicks do not stack popups.
        Static Ajuda As Ajuda_Lucratividade_Agrupada
        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda = New Ajuda_Lucratividade_Agrupada
            Ajuda.Mostrar(Me, B_Ajuda_Rel_Lucratividade, Nothing)
        End If

    End Sub

End Class
