' Screen for a time-book report: the user picks a date range and an employee, and the print button
' asks the bound Classe_Livro_Ponto_Relatorio controller to search and then open the report.
' Clicking the employee field's magnifier first animates this screen to the search window's
' minimum size and then opens a simple employee search. When that search ends, the screen animates
' back to Tela_Raiz's minimum size and the chosen employee is written into the controller's
' Detalhe_Funcionario. The controller's Pesquisa_Concluida event either shows an error or opens
' the report behind a circular wait overlay, and Tempo sets the timing of every transition.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.S9_Tipos_Parametro_Relatorio
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Espera_Circular
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Telas.Tela_Funcionarios
Imports S9_Telas.Tela_Funcionarios_Busca_Filtro
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Rel_Livro_Ponto

#Region " Atributos "

    ''' <summary>
    ''' Passed as the duration to every Animar_Altura and Animar_Largura call and to the search's
    ''' Exibir, so changing it retimes all transitions on this screen together.
    ''' </summary>
    Private Tempo As Decimal = 100

    ''' <summary>
    ''' Declared WithEvents so Terminou_Pesquisa is handled; each magnifier click assigns a new
    ''' instance, and VB moves that handler to the new object on assignment.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Read by the F1 handler to choose which help content Arquivos_Ajuda opens.
    ''' </summary>
    Public ReadOnly Property Tela_Enum() As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.RelatórioPontoGeral
        End Get
    End Property

#End Region

#Region " Controlador "

    ''' <summary>
    ''' WithEvents lets this screen handle Pesquisa_Concluida; the same instance is the DataContext,
    ''' so the XAML bindings and this code share one controller state.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Livro_Ponto_Relatorio()

#End Region

#Region " Construtores "

    Public Sub New()

        InitializeComponent()

        ' Set after InitializeComponent so the bindings declared in XAML resolve against the
        ' controller.
        DataContext = Controlador

    End Sub

#End Region

#Region " Estilos "

    Private Sub Tela_Rel_Livro_Ponto_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static keeps the flag across calls, so initial focus goes to the employee field only on
        ' the first Loaded, even though WPF raises Loaded again whenever the element re-enters a
        ' visual tree.
        Static lg_Carregamento_Realizado As Boolean = False

        If lg_Carregamento_Realizado Then Exit Sub

        lg_Carregamento_Realizado = True

        Text_Funcionario.Focus()
    End Sub
    Private Sub Tela_Rel_Livro_Ponto_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset in Case Else, so only F1 and Escape are consumed;
        ' Escape is consumed even when the control bar is disabled and nothing closes.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.Escape
                ' Closing follows the enabled state of the control bar, so Escape cannot close the
                ' screen while those buttons are disabled.
                If CType(Botoes_Controle_Tela, Control).IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Rel_Livro_Ponto_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Swallows double-clicks in the tunnelling phase, so they never reach the buttons inside
        ' the control bar.
        e.Handled = True
    End Sub

#End Region

#Region " Botões "

    ' Imprimir
    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        ' Clears inline error messages from an earlier attempt, so only failures from this click
        ' stay marked.
        Funcoes.Limpa_Mensagens_Erro(Me)
        ' Focus returns to the print button after a dialog unless a date field is the cause.
        Dim Objeto_Foco As Object = btnImprimir
        Try
            ' A failed validation surfaces here as an exception; a finished search is reported
            ' later through the Pesquisa_Concluida event.
            Controlador.Pesquisar_Livro_Ponto()
        Catch ex As Campo_Obrigatorio_Branco
            ' Only these two field names are mapped to a date picker; any other name keeps focus
            ' on the button and sets no inline message.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Objeto_Foco = Dtp_Inicio
                    Dtp_Inicio.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Objeto_Foco = Dtp_Fim
                    Dtp_Fim.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Any other failure is shown under the title "Erro" and returns focus to the print
            ' button.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

#End Region

#Region " Outros "

    Private Sub Text_Funcionario_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Funcionario.Clicou_Lupa
        ' A fresh search object is built on every click, with three template keys for simple,
        ' medium and full views of employees.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext,
                                                             Funcionarios,
                                                             Funcionarios,
                                                             Classe_Funcionarios,
                                                             Tela_Funcionarios)("Funcionários  - Busca",
                                                                                {"Busca_Simples_Funcionarios",
                                                                                "Busca_Media_Funcionarios",
                                                                                "Busca_Completa_Funcionarios"},
                                                                                "Estilo_Expander_Busca_Outros",
                                                                                "Estilo_Borda_Externa_Outros",
                                                                                "Nome",
                                                                                New Tela_Funcionarios_Busca_Filtro,
                                                                                Nothing,
                                                                                Nothing,
                                                                                False,
                                                                                False,
                                                                                Nothing,
                                                                                "",
                                                                                "Últimos Acessados",
                                                                                Nothing,
                                                                                True,
                                                                                Nothing,
                                                                                False,
                                                                                Ambiente.Versao_Shop.Padrao,
                                                                                New Classe_Funcionarios(False, False),
                                                                                Nothing,
                                                                                Nothing,
                                                                                "",
                                                                                Nothing)


        ' Photos are fetched only while the full template is active, so switching to the simple or
        ' medium template turns them off.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = True
            ' Limits each result page of the search to three records.
            .Registros_Pagina = 3
        End With

        With _Pesquisa_Funcionarios
            ' These minimums are the target size this screen animates to before the search opens.
            .MinHeight = 532
            .MinWidth = 908
        End With

        ' Copied into locals so the completion lambdas below use these references when the
        ' animations finish.
        Dim Janela_Responsavel As Window = Me.Janela_Responsavel
        Dim Tela_Atual As Tela_Rel_Livro_Ponto = Me

        'animar altura
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, _Pesquisa_Funcionarios.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                      ' On completion the height is pinned to the target,
                                                                                                                      ' and a JaltaRioJanela_Host window gets the target
                                                                                                                      ' width here; the width animation's callback sets
                                                                                                                      ' its height.
                                                                                                                      Tela_Atual.Height = _Pesquisa_Funcionarios.MinHeight
                                                                                                                      If TypeOf Janela_Responsavel Is JaltaRioJanela_Host Then
                                                                                                                          Janela_Responsavel.Width = _Pesquisa_Funcionarios.MinWidth
                                                                                                                      End If
                                                                                                                  End Sub, False)

        'animar largura
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, _Pesquisa_Funcionarios.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                     ' Hidden before Abrir_Selecao attaches it, so
                                                                                                                     ' nothing shows until Exibir presents it using the
                                                                                                                     ' same Tempo.
                                                                                                                     _Pesquisa_Funcionarios.Opacity = 0
                                                                                                                     ' The field's current text is passed as the starting
                                                                                                                     ' search term.
                                                                                                                     _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Dtp_Inicio, Text_Funcionario.Text, New Thickness(10, 10, 10, 10), Text_Funcionario, False, True, True, True, True)
                                                                                                                     _Pesquisa_Funcionarios.Exibir(Tempo, 0, Nothing, True)
                                                                                                                     Tela_Atual.Width = _Pesquisa_Funcionarios.MinWidth
                                                                                                                     If TypeOf Janela_Responsavel Is JaltaRioJanela_Host Then
                                                                                                                         Janela_Responsavel.Height = _Pesquisa_Funcionarios.MinHeight
                                                                                                                     End If
                                                                                                                 End Sub, False)
    End Sub

    ''' <summary>
    ''' The size is restored before the cancel and null checks, so the screen shrinks back however
    ''' the search ended.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios1_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        Dim Janela_Responsavel As Window = Me.Janela_Responsavel
        Dim Tela_Atual As Tela_Rel_Livro_Ponto = Me

        'animar altura
        Animar_Altura(Tela_Atual, Tela_Atual.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0, Sub() Tela_Atual.Height = Tela_Raiz.MinHeight, True)

        'animar largura
        Animar_Largura(Tela_Atual, Tela_Atual.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0, Sub() Tela_Atual.Width = Tela_Raiz.MinWidth, True)
        ' A cancel or an empty selection keeps the employee already chosen.
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        With Controlador.Detalhe_Funcionario

            ' The three values are assigned while Desabilita_Buscas is True and it is reset right
            ' after, so its effect covers these assignments only.
            .Desabilita_Buscas = True
            ' Ordem is stored as the value to save, Codigo as the key and Apelido as the displayed
            ' text.
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Apelido
            .Desabilita_Buscas = False
        End With
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Marked handled so the controller sees that this screen dealt with the result.
        e.Handled = True
        If e.Exception IsNot Nothing Then
            ' After the user closes the dialog, focus moves on to the next control.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, New CallBack_Opcional(Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))), "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The overlay is shown first; in its completion callback the report opens and the overlay
        ' then hides itself.
        Dim Espera As New Espera_Circular()
        Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Sub()
                                                                            ' Tells the report to give focus back to the print
                                                                            ' button when it closes.
                                                                            Relatorio.Retorno_Foco = btnImprimir
                                                                            Controlador.Abrir_Relatorio()
                                                                            Ocultar_Tela(Espera, 300, 0, True, Nothing, False, Nothing)
                                                                        End Sub, Nothing, True, Nothing)

    End Sub

#End Region


End Class
