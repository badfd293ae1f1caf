' A dockable screen that prints the employee-voucher report. Ctrl+P or the print button asks
' Controlador to search, and the controller's Pesquisa_Concluida event either shows the error or
' opens the report behind a spinner. The employee lookup opens a search screen inside this one.
' First the screen and host window grow to that search screen's minimum size; when the search ends
' they shrink back to Tela_Raiz's minimums and the chosen employee is copied into
' Controlador.Detalhe_Funcionario. Bindings read the controller, which is the DataContext.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Vales_De_Funcionarios : Inherits JaltaRioTela_Acoplavel
''' <summary>
''' Duration passed to every resize animation and to the search screen's fade-in.
''' </summary>
Private Tempo As Decimal = 100
    ''' <summary>
    ''' Recreated on each magnifier click; because the field is WithEvents, the Terminou_Pesquisa
    ''' handler moves to each new instance on assignment.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Public Sub New()
        InitializeComponent()
        ' Controlador's field initializer runs before this constructor body, so it is already
        ' built here.
        DataContext = Controlador
    End Sub
    Public WithEvents Controlador As New Classe_Vales_De_Funcionarios_Relatorio
    Private Sub Tela_Rel_Vales_De_Funcionarios_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' A Static local in an instance method is kept per instance, so focus is set only on the
        ' first Loaded even if the screen is loaded again.
        Static primeira_vez As Boolean = False
        If primeira_vez Then Return
        primeira_vez = True

        Text_Funcionario.Focus()
    End Sub

#Region "CONTROLES DE TELA"

    Private Sub Tela_Rel_Vales_De_Funcionarios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+P and Escape stay handled whatever the enabled state. Only other keys reach
        ' the parent.
        e.Handled = True
        ' The test masks only Control, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                If Ctrl Then
                    ' With the print button disabled, Ctrl+P is still swallowed and does nothing.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the screen only while the control buttons are enabled; otherwise
                ' the key is swallowed.
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Handling the tunnelling preview event stops double-clicks on the control buttons before the
    ''' buttons or any bubbling MouseDoubleClick handler see them.
    ''' </summary>
    Private Sub Tela_Rel_Vales_De_Funcionarios_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub
#End Region

#Region "IMPRESSÃO"
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Clears inline errors left by an earlier attempt before validating again.
        Limpa_Mensagens_Erro(Me)
        ' Element passed to the dialog; it starts as the print button and is switched to the date
        ' picker that failed validation.
        Dim UI_Op As Object = btnImprimir
        ' Without the Corporate flag, the report is refused before any search runs.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.",, , , , Tamanhos_Dialogo_Modal.Medio, , Text_Funcionario,)
            Return
        End If
        Try
            ' The report is opened from Controlador_Pesquisa_Concluida; the log line below is
            ' written only when this call returns without throwing.
            Controlador.Pesquisar_Vales()
            Dim Texto As String
            Texto = "Imprimiu relatório - " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Vale)
            Log.Log.Escrever(Util.Log.Enum.Modulo.Financeiro, Util.Log.Enum.Telas.Relatorio_de_Vale_de_Funcionarios, Util.Log.Enum.Acao_INTERMEDIARIO.Acao_Acao, Texto)
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only the two date fields get an inline error; any other missing field shows the
            ' dialog with the print button as its element.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    UI_Op = Dtp_Inicio
                    Dtp_Inicio.Mensagem_Erro = ex.Message
                Case "Data Final"
                    UI_Op = Dtp_Fim
                    Dtp_Fim.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,, , , , Tamanhos_Dialogo_Modal.Medio, , UI_Op,)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message,, , , , Tamanhos_Dialogo_Modal.Medio, , UI_Op,)
        End Try
    End Sub
#End Region

#Region "FUNCIONARIOS"

    ''' <summary>
    ''' Photos are searched only with the complete template; switching to the simple or medium
    ''' template sets the flag back to False.
    ''' </summary>
    Private Sub OnTemplateChanged(send As Object, Nome_Template As String)
        _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
    End Sub
    Private Sub Text_Funcionario_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Funcionario.Clicou_Lupa
        ' The three template names must match those tested in OnTemplateChanged.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca",
                                                                                                                                            New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                                 "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro",
                                                                                                                                  "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                                                 Ambiente.Versao_Shop.Corporative, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        ' Attached by hand to each new instance, because Alterou_Template has no Handles clause.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, AddressOf OnTemplateChanged

        ' The search lists all salespeople and technicians, three records per page.
        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = True
            .Registros_Pagina = 3
        End With

        _Pesquisa_Funcionarios.MinHeight = 472
        _Pesquisa_Funcionarios.MinWidth = 908
        ' The host window is read once, so both animation callbacks use the same window.
        Dim Janela As Window = Janela_Responsavel
        ' The screen grows to the search screen's 908 x 472 minimum before it opens. The host
        ' window is resized only when it is a JaltaRioJanela_Host.
        Animar_Altura(Me, ActualHeight, _Pesquisa_Funcionarios.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                             Me.Height = _Pesquisa_Funcionarios.MinHeight
                                                                                             If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Funcionarios.MinWidth
                                                                                         End Sub, False)
        ' When the width animation ends, the search opens at opacity 0 and then fades in, so it
        ' appears only after the screen has grown.
        Animar_Largura(Me, ActualWidth, _Pesquisa_Funcionarios.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                           _Pesquisa_Funcionarios.Opacity = 0
                                                                                           _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Filial, Text_Funcionario.Text, New Thickness(10, 35, 10, 35), Text_Funcionario, False, True, True, True, True)
                                                                                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Funcionarios, Tempo, 0, Nothing, True)
                                                                                           Me.Width = _Pesquisa_Funcionarios.MinWidth
                                                                                           If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Funcionarios.MinHeight
                                                                                       End Sub, False)
    End Sub


    Private Sub _Pesquisa_Funcionarios1_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        ' The screen shrinks back before the cancel checks, so it also returns to its minimum size
        ' on cancel or when nothing was chosen.
        Animar_Altura(Me, Me.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0, Sub() Me.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Me, Me.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0, Sub() Me.Width = Tela_Raiz.MinWidth, True)
        If Cancelado Then Return
        If Entidade_Selecionada Is Nothing Then Return
        With Controlador.Detalhe_Funcionario
            ' Ordem, Codigo and Apelido are written while Desabilita_Buscas is True, and the flag
            ' is reset only after all three are set.
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Apelido
            .Desabilita_Buscas = False
        End With
    End Sub

#End Region

#Region "FILIAL"
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Branch selection is left to the controller's detail object, with Text_Filial's current
        ' text as the starting search.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Dtp_Inicio, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                              New Thickness(10, 35, 10, 10), Text_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "CONTROLER"

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Marked handled so the event goes no further.
        e.Handled = True
        If e.Exception IsNot Nothing Then
            ' When the dialog closes, focus moves to the next element.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, , , , , Tamanhos_Dialogo_Modal.Medio, , , Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
            Exit Sub
        End If

        ' The spinner is shown first; its callback then opens the report.
        Dim espera As New Espera_Circular
        Exibir_Tela(espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Async Sub()
                                                                            ' Task.Run only queues the work back onto the UI
                                                                            ' dispatcher, so Abrir_Relatorio itself runs on the
                                                                            ' UI thread.
                                                                            Await Task.Run(Sub() Dispatcher.BeginInvoke(Sub()
                                                                                                                            ' Set before the report opens, so Relatorio has the
                                                                                                                            ' print button as Retorno_Foco.
                                                                                                                            Relatorio.Retorno_Foco = btnImprimir
                                                                                                                            Controlador.Abrir_Relatorio()
                                                                                                                        End Sub))
                                                                        End Sub, Nothing, True, Nothing)
    End Sub

#End Region

#Region "VALIDACOES"
    Private Sub Dtp_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Fim.Data_Selecionada_Changed
        ' A new end date clears the start date's error and warning, but only when the start date
        ' currently shows an error.
        If String.IsNullOrEmpty(Dtp_Inicio.Mensagem_Erro) Then Return
        Dtp_Inicio.Mensagem_Erro = ""
        Dtp_Inicio.Mensagem_Atencao = ""
    End Sub
#End Region

End Class
