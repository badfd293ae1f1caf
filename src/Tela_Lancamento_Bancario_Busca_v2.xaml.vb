' Runs the search screen for bank account entries. It validates the filter bound to the
' controller, starts the controller's search and reports the result through Concluiu_Pesquisa. The
' search button or F11 calls Gravar_Lancamentos, which shows a wait overlay and calls Pesquisar.
' The result comes back through the controller's Pesquisa_Concluida event. That handler hides the
' overlay and then either shows an error or "no records" dialog and keeps the screen open, or
' hides the screen and raises Concluiu_Pesquisa(True). _Espera_Circular is the state these two
' share.
Imports System.Windows.Controls
Imports S9_Funcoes
Imports System.Linq.Expressions
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Input
Imports S9_Excecao

Public Class Tela_Lancamento_Bancario_Busca_v2

    ''' <summary>
    ''' Raised only from animation callbacks, after the screen has finished hiding: True when a
    ''' search found at least one entry, False when the user goes back.
    ''' </summary>
    Public Event Concluiu_Pesquisa(ByVal Buscou As Boolean)

#Region "Controlador"

    ''' <summary>
    ''' Declared WithEvents so Pesquisa_Concluida can be handled below. The same object is the
    ''' screen's DataContext, so the filter fields bind straight to it.
    ''' </summary>
    Private WithEvents _Controlador As S9_Classes.Classe_Financeiro_Contas_Bancarias_Lancamentos_V2

    Public ReadOnly Property Controlador() As S9_Classes.Classe_Financeiro_Contas_Bancarias_Lancamentos_V2
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' The wait overlay of a pending search. It is created in Gravar_Lancamentos, and every branch
    ''' of the completion handler sets it back to Nothing.
    ''' </summary>
    Private _Espera_Circular As Espera_Circular

#End Region

#Region "Construtores"

    ''' <summary>
    ''' The controller must not be Nothing, since the constructor reads its Filtro at once.
    ''' Tipo_Acao is set to 1 so the action combo starts on that option.
    ''' </summary>
    Public Sub New(ByVal Controlador As S9_Classes.Classe_Financeiro_Contas_Bancarias_Lancamentos_V2)

        'Esta chamada é exigida pelo designer.
        InitializeComponent()

        'Inicializar os controladores vm da tela
        _Controlador = Controlador

        'Define o Combo para buscar as entradas por padrão
        Controlador.Filtro.Tipo_Acao = 1

        'Poe o datacontext da tela em si como os filtros do controlador
        DataContext = _Controlador

        'Da o foco ao primeiro campo
        Conta_Busca.Focus()

    End Sub

#End Region

#Region "Metodos"

    ''' <summary>
    ''' The dialog at the end is reached only when something failed, because the success path leaves
    ''' by Exit Sub. The dialog then receives _Controle as its focus target.
    ''' </summary>
    Private Sub Gravar_Lancamentos()

        Dim _Mensagem As String = ""
        ' Default focus target for the error dialog. A validation failure on a listed field
        ' replaces it with that field.
        Dim _Controle As Control = B_Buscar_Lancamentos

        Try

            'Valida a pesquisa
            _Controlador.Valida_Pesquisa()

            'EXIBE A ESPERA CIRCULLAR NO MODO POPUP PENDENTE
            _Espera_Circular = New Espera_Circular

            ' Shown only after Valida_Pesquisa returns, so a validation failure never creates an
            ' overlay.
            Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            'CHAMA a rotina de PESQUISAR
            _Controlador.Pesquisar()

            ' Success leaves here. The overlay stays up until _Controlador_Pesquisa_Concluida
            ' hides it.
            Exit Sub

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            _Mensagem = ex.Message

            ' Maps the field name carried by the exception to its control, marks that control with
            ' the message and makes it the focus target. A name that is not listed leaves the
            ' search button as the target and marks no field. The Case strings must match the
            ' names raised by validation exactly.
            Select Case ex.Nome_Campo

                Case "Valor"
                    _Controle = Valor
                    Valor.Mensagem_Erro = ex.Message

                Case "Valor Combo"
                    _Controle = Valor_Opcoes
                    Valor_Opcoes.Mensagem_Erro = ex.Message

                Case "Data Emissão"
                    _Controle = Emissao_Inicio
                    Emissao_Inicio.Mensagem_Erro = ex.Message

                Case "Data Emissão Final"
                    _Controle = Emissao_Ate
                    Emissao_Ate.Mensagem_Erro = ex.Message

                Case "Data Gravação"
                    _Controle = Grav_Inicio
                    Grav_Inicio.Mensagem_Erro = ex.Message

                Case "Data Gravação Final"
                    _Controle = Grav_Ate
                    Grav_Ate.Mensagem_Erro = ex.Message

                Case "Número Doc."
                    _Controle = Numero_Do_Documento
                    Numero_Do_Documento.Mensagem_Erro = ex.Message

                Case "Tipo de Doc."
                    _Controle = Tipo_Documento_Opcoes
                    Tipo_Documento_Opcoes.Mensagem_Erro = ex.Message

                Case "Descrição"
                    _Controle = Descricao
                    Descricao.Mensagem_Erro = ex.Message

                Case "Consolidação"
                    _Controle = Consolidacao_Opcoes
                    Consolidacao_Opcoes.Mensagem_Erro = ex.Message

                Case "Ação"
                    _Controle = Acao_Opcoes
                    Acao_Opcoes.Mensagem_Erro = ex.Message

            End Select

        Catch ex As Exception

            ' Joins the messages of the exception and each inner exception, separated by a blank
            ' line. For example, an outer "A" wrapping "B" gives "A", a blank line, then "B".
            ' _Mensagem is empty here because only the other Catch fills it.
            Dim _Exception As Exception = ex
            Do
                If Not String.IsNullOrEmpty(_Mensagem) Then
                    _Mensagem += vbCrLf + vbCrLf
                End If
                _Mensagem += _Exception.Message
                _Exception = _Exception.InnerException
            Loop While (_Exception IsNot Nothing)

        End Try

        'EXIBE A MENSAGEM DE ATENCAO
        Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção",
            _Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
            Nothing, _Controle, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

#End Region

#Region "Eventos"

    Private Sub B_Buscar_Lancamentos_Click() Handles B_Buscar_Lancamentos.Click
        ' SE PASSAR SEM ERRO --> INICIA A PESQUISA
        Gravar_Lancamentos()
    End Sub

    ''' <summary>
    ''' Opens the bank account picker for the filter's account, passing the text already typed in
    ''' Conta_Busca as a search argument.
    ''' </summary>
    Private Sub Conta_Busca_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Conta_Busca.Clicou_Lupa

        _Controlador.Filtro.Detalhe_Conta_Bancaria.Selecionar(Tela_Raiz_Contas_Rec_Busca, _
                                                    Tela_Em_Si_Contas_Rec_Busca, _
                                                    "Contas Bancárias - Busca", Check_Valor, Nothing, _
                                                    Conta_Busca.Text, Nothing, Nothing, Nothing, "", _
                                                    Nothing, Nothing, New Thickness(50, 20, 50, 20), _
                                                    Conta_Busca, False, False, _
                                                    S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, _
                                                    Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Error marks on this screen are cleared before the controller resets the filter, and then
    ''' focus returns to the account field.
    ''' </summary>
    Private Sub B_Limpar_Lancamentos_Click() Handles B_Limpar_Lancamentos.Click

        'Limpa Mensagens de Erro
        Funcoes.Limpa_Mensagens_Erro(Me)

        'Limpa os filtros
        _Controlador.Limpar_Filtro_Busca()

        'Da o foco para o campo de Nome
        Conta_Busca.Focus()

    End Sub

    ''' <summary>
    ''' Concluiu_Pesquisa(False) is raised inside the callback, so listeners hear it only after the
    ''' hide animation ends.
    ''' </summary>
    Private Sub B_Voltar_Lancamentos_Click() Handles B_Voltar_Lancamentos.Click

        'Oculta em animacao
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
        Sub()
            RaiseEvent Concluiu_Pesquisa(False)
        End Sub, False, Nothing)
    End Sub

    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        ' Marked handled for every outcome, including errors and empty results.
        e.Handled = True
        ' A failed search shows the message and hides the overlay but keeps this screen open. The
        ' dialog's callback moves focus to the next control.
        If e.Exception IsNot Nothing Then

            'Exibe a mensagem informando o erro
            Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", e.Exception.Message,
            Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
            Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)),
            "", TextAlignment.Center, False, True, False)

            'Oculta em animacao
            Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)

            ' Cleared so the overlay field holds nothing once the search is over.
            _Espera_Circular = Nothing

            Exit Sub
        End If

        ' The controller must derive from this JaltaRioClasse_Dados type, or the cast throws
        ' InvalidCastException.
        If CType(_Controlador, JaltaRioClasse_Dados(Of S9_Classe_Dados.Financeiro_Contas_Bancarias_Lancamentos, S9_Classe_Dados.S9DbContext)).Lista.Count = 0 Then

            'Exibe a mensagem informando que não achou nada
            Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca, Tela_Em_Si_Contas_Rec_Busca, "Atenção", "Nenhum registro encontrado.",
            Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
            Nothing, B_Buscar_Lancamentos, Nothing, "", TextAlignment.Center, False, True, False)

            'Oculta em animacao
            Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)

            ' The screen stays open so the user can change the filter; the dialog returns focus to
            ' the search button.
            _Espera_Circular = Nothing

            Exit Sub
        End If

        'Oculta em animacao
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True,
        Sub()

            'Oculta em animacao
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
            Sub()
                ' Runs only after the overlay has hidden and then this screen has hidden, in that
                ' order.
                RaiseEvent Concluiu_Pesquisa(True)
            End Sub, False, Nothing)

        End Sub, False, Nothing)

        ' Cleared without waiting for the animations. The overlay argument was already evaluated,
        ' and the nested callbacks use Me, not this field.
        _Espera_Circular = Nothing

    End Sub

    ''' <summary>
    ''' Shortcut keys work only while the matching button is enabled. F11 searches, F5 clears and
    ''' Escape goes back, and each moves focus to its button before running the click handler.
    ''' </summary>
    Private Sub Tela_Lancamentos_Bancarios_Busca_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            'Busca - F11
            Case Key.F11

                'Verifica se pode buscar
                If B_Buscar_Lancamentos.IsEnabled Then
                    B_Buscar_Lancamentos.Focus()
                    B_Buscar_Lancamentos_Click()
                End If

            Case Key.F5

                'Verifica se pode limpar
                If B_Limpar_Lancamentos.IsEnabled Then
                    B_Limpar_Lancamentos.Focus()
                    B_Limpar_Lancamentos_Click()
                End If

            Case Key.Escape

                'Verifica se pode voltar
                If B_Voltar_Lancamentos.IsEnabled Then
                    B_Voltar_Lancamentos.Focus()
                    B_Voltar_Lancamentos_Click()
                End If
            Case Else

                ' Any other key is left unhandled, so it reaches the focused control as usual.
                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Lancamentos_Bancarios_Busca_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value between calls on this instance, so focus is set only on
        ' the first Loaded even if the event fires again.
        Static _Carregada As Boolean
        If _Carregada Then Exit Sub
        _Carregada = True

        Me.Conta_Busca.Focus()

    End Sub

    ''' <summary>
    ''' Called whenever an optional filter field changes visibility. If its check box is ticked the
    ''' field takes focus; otherwise its error message is cleared. Controle is Object, so Focus and
    ''' Mensagem_Erro are late-bound and the control must expose both.
    ''' </summary>
    Public Sub Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(ByRef Check As CheckBox, ByRef Controle As Object)

        If Check.IsChecked Then
            Controle.Focus()
        Else
            Controle.Mensagem_Erro = ""
        End If

    End Sub

    Private Sub Valor_Opcoes_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Valor_Opcoes.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Valor, Valor_Opcoes)
    End Sub

    Private Sub Emissao_Inicio_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Emissao_Inicio.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Emissao, Emissao_Inicio)
    End Sub

    Private Sub Grav_Inicio_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Grav_Inicio.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Gravacao, Grav_Inicio)
    End Sub

    Private Sub Numero_Do_Documento_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Numero_Do_Documento.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Numero_Documento, Numero_Do_Documento)
    End Sub

    Private Sub Tipo_Documento_Opcoes_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Tipo_Documento_Opcoes.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Tipo_Documento, Tipo_Documento_Opcoes)
    End Sub

    Private Sub Descricao_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Descricao.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Descricao, Descricao)
    End Sub

    Private Sub Consolidacao_Opcoes_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Consolidacao_Opcoes.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Consolidacao, Consolidacao_Opcoes)
    End Sub

    Private Sub Acao_Opcoes_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Acao_Opcoes.IsVisibleChanged
        Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Check_Acao, Acao_Opcoes)
    End Sub

    ''' <summary>
    ''' Picking an end emission date clears the error and warning on the start date, but only when
    ''' an error is present.
    ''' </summary>
    Private Sub Emissao_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Emissao_Ate.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Emissao_Inicio.Mensagem_Erro) Then
            Emissao_Inicio.Mensagem_Erro = ""
            Emissao_Inicio.Mensagem_Atencao = ""
        End If
    End Sub
    ''' <summary>
    ''' Same rule for recording dates: a new end date clears the start date's error and warning when
    ''' an error is shown.
    ''' </summary>
    Private Sub Grav_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Grav_Ate.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Grav_Inicio.Mensagem_Erro) Then
            Grav_Inicio.Mensagem_Erro = ""
            Grav_Inicio.Mensagem_Atencao = ""
        End If
    End Sub

#End Region

End Class
