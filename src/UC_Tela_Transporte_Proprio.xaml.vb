' A WPF user control for editing one own-transport record that belongs to the freight record open
' in a parent screen. The constructor borrows the parent's transport controller as its data
' context, pauses the parent's dirty checker and starts its own checker on the root element. On
' first load it either looks up the record by its order or prepares a new line tied to the
' parent's freight order. Saving runs through the save button's validation event, which checks
' permissions, asks the controller to save and turns validation exceptions into field error
' messages. Closing confirms discarding changes, hides the control, refreshes the parent's
' transport list and resumes the parent's checker.
Imports System.Windows
Imports System.Windows.Controls
Imports Xceed.Wpf.DataGrid.Views
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_DirtyChecker
Imports S9_Classe_Dados.Util.Log

Partial Class UC_Tela_Transporte_Proprio

#Region " Propriedades "

    ''' <summary>
    ''' Tela pai que vai exibir essa tela
    ''' </summary>
    ''' <remarks></remarks>
    Private _Tela_Pai As UC_Tela_Frete

    ''' <summary>
    ''' Ordem do transporte que esta sendo editado
    ''' </summary>
    ''' <remarks></remarks>
    Private _Ordem_Transporte As Int32

    ''' <summary>
    ''' Employee search window, built anew on each magnifier click and released once the search
    ''' finishes.
    ''' </summary>
    Private WithEvents _Pesquisa_Responsavel As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Private _Espera_Circular As Espera_Circular

    ''' <summary>
    ''' Same controller object the parent holds in Controlador_Transportes, so edits made here are
    ''' visible to the parent.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Transporte_Proprio

    ''' <summary>
    ''' Watches the controls under Tela_Raiz; its DirtyChanged event drives whether B_Gravar is
    ''' enabled.
    ''' </summary>
    Public WithEvents _DChecker As DirtyChecker

    Public ReadOnly Property Controlador As Classe_Transporte_Proprio
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region " Construtores "

    ''' <summary>
    ''' An order of 0 (the default) means a new record is created on load; any positive order is
    ''' looked up for editing. InitializeComponent must run first because Tela_Raiz is used below.
    ''' </summary>
    Public Sub New(ByVal Tela_Pai As UC_Tela_Frete, Optional ByVal Ordem_Transporte As Int32 = 0)
        InitializeComponent()
        _Ordem_Transporte = Ordem_Transporte
        _Tela_Pai = Tela_Pai
        ' Stays paused while this screen is open and is resumed only when Fechar confirms closing.
        _Tela_Pai.DChecker.Pausado = True
        _Controlador = _Tela_Pai.Controlador.Controlador_Transportes
        ' Bindings resolve against the controller, so fields read and write Controlador.Linha and
        ' related properties.
        Me.DataContext = Me.Controlador
        Me._DChecker = New DirtyChecker()
        Me._DChecker.Container = Me.Tela_Raiz
        ' Start records the current values as the clean baseline; it is called again after Novo
        ' and after a successful save to reset that baseline.
        Me._DChecker.Start()
    End Sub

#End Region

#Region " Eventos "
    Public Event Fechou_Tela()
#End Region

#Region " Funções e Procedimentos "

    ''' <summary>
    ''' Creates a blank line, links it to the parent's freight order and restarts the checker so the
    ''' prefilled order does not count as a user change.
    ''' </summary>
    Private Sub Novo()
        Controlador.Nova_Linha()
        Controlador.Linha.Ordem_Frete = _Tela_Pai.Controlador.Linha.Ordem
        _DChecker.Start()
        Me.Nome.Focus()
    End Sub

    ''' <summary>
    ''' Task.Run only posts the lookup to the dispatcher, so the await finishes almost at once; both
    ''' the lookup and the focus call are queued on the UI thread, with the lookup queued first.
    ''' </summary>
    Private Async Sub Edicao()
        Await Task.Run(Sub()
                           Me.Dispatcher.BeginInvoke(Sub()
                                                         ' Falls back to a new record only when the lookup
                                                         ' fails and the line still has order 0, then tells
                                                         ' the user the record was not found.
                                                         If Not Controlador.Acha1(_Ordem_Transporte) AndAlso Controlador.Linha.Ordem = 0 Then
                                                             Novo()
                                                             Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", Me.B_Voltar, Nothing, Nothing, False, "OK")
                                                         End If
                                                     End Sub)
                       End Sub)
        Me.Dispatcher.BeginInvoke(Sub()
                                      Me.Nome.Focus()
                                  End Sub)
    End Sub

    ''' <summary>
    ''' Starts the "Desce_Inativo" storyboard when True and "Sobe_Inativo" when False.
    ''' </summary>
    Private Sub Animar_Aba_Inativo(ByVal Desce_Aba As Boolean)
        Dim SBoard As Animation.Storyboard = Nothing
        If Desce_Aba Then
            SBoard = Me.FindResource("Desce_Inativo")
        Else
            SBoard = Me.FindResource("Sobe_Inativo")
        End If

        If SBoard IsNot Nothing Then
            SBoard.Begin()
        End If
    End Sub

#Region " Botões "

#End Region

#End Region

#Region " Eventos dos botões de comando da tela (Fechar, MAX, Etc)"

#Region " Loaded "

    Private Sub Tela_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so the first Loaded alone
        ' chooses between edit and new even if the control is loaded again.
        Static _loadHandled As Boolean = False

        If _loadHandled = True Then Exit Sub

        _loadHandled = True

        If _Ordem_Transporte > 0 Then
            Edicao()
        Else
            Novo()
        End If
    End Sub

#End Region

#Region " Fechar "

    ''' <summary>
    ''' Passes the header's event args so Fechar can cancel the header's close.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        Fechar(e)
    End Sub

    ''' <summary>
    ''' Fecha a tela
    ''' </summary>
    ''' <param name="Evento">Se informado, indica se a tela deve ser realmente fechada</param>
    ''' <remarks></remarks>
    Public Sub Fechar(Optional ByVal Evento As JaltaRioControls.ControleTelaEventArgs = Nothing)
        ' When the user keeps the changes, the close is cancelled through the args; called without
        ' args (Voltar button, Escape) nothing happens and the screen stays open.
        If _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar) = False Then
            If Evento IsNot Nothing Then Evento.Cancelar = True : Exit Sub
        Else
            Modulo_Animacoes.Ocultar_Tela(Me)
            ' Reloads the parent's transport list for the parent's freight order so saved rows
            ' appear there.
            _Tela_Pai.Controlador.Controlador_Transportes.Pesquisar(Me._Tela_Pai.Controlador.Linha.Ordem)
            _Tela_Pai.DChecker.Pausado = False
        End If
    End Sub

    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        Fechar()
    End Sub

#End Region

#Region " Teclas atalho "

    ''' <summary>
    ''' F2 saves, F5 starts a new record and Escape closes, each only while its button is enabled;
    ''' marking the key handled stops it reaching outer handlers.
    ''' </summary>
    Private Sub Tela_Funcionarios_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Input.Key.F2
                If Me.B_Gravar.IsEnabled = True Then
                    e.Handled = True
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar()
                End If
            Case Input.Key.F5
                If Me.B_Novo.IsEnabled = True Then
                    e.Handled = True
                    B_Novo_Click(Nothing, Nothing)
                End If
            Case Input.Key.Escape
                If Me.B_Voltar.IsEnabled Then
                    e.Handled = True
                    Fechar()
                End If
        End Select
    End Sub

#End Region

#End Region

#Region " Cadastro "
    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Saving is possible only while there are unsaved changes.
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Novo_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Novo.Click
        Novo()
    End Sub

    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells B_Gravar the save failed. Ctrl starts as B_Voltar and is the
    ''' control focused when the error dialog closes unless a field case replaces it.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Ctrl As Control = Me.B_Voltar
        Try
            Dim Novo As Boolean = Me.Controlador.Linha.Ordem = 0
            ' Order 0 means the line was never saved, so the "Fretes" Inserir permission is
            ' checked; otherwise Alterar. Denial stops before any save.
            If Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Fretes", If(Novo = True, Seguranca.Classe_Segurancas.Tipo_Funcao.Inserir, Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar), Me.B_Gravar) = False Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If
            Funcoes.Limpa_Mensagens_Erro(Me)
            Controlador.Gravar_Linha_Proprio()
            ' Resets the baseline after saving, which turns B_Gravar off through DirtyChanged.
            _DChecker.Start()
            ' The log text uses the parent freight's Codigo, not a transport field.
            Dim Mensagem_Log As String = "Alterou o registro " & Me._Tela_Pai.Controlador.Linha.Codigo
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.CADASTROS, S9_Classe_Dados.Util.Log.Enum.Telas.FRETE, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.ALTERAR, Mensagem_Log)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            ' Each known field name gets its message shown on the matching control; an unknown
            ' name leaves the focus target as B_Voltar.
            Select Case ex.Nome_Campo
                Case "Nome"
                    Ctrl = Me.Nome
                    Me.Nome.Mensagem_Erro = ex.Message
                Case "Placa"
                    Ctrl = Me.Placa_Frete_Proprio
                    Me.Placa_Frete_Proprio.Mensagem_Erro = ex.Message
                Case "UF Placa"
                    Ctrl = Me.Placa_UF_Frete_Proprio
                    Me.Placa_UF_Frete_Proprio.Mensagem_Erro = ex.Message
                Case "Volume"
                    Ctrl = Me.Volume_Frete_Proprio
                    Me.Volume_Frete_Proprio.Mensagem_Erro = ex.Message
            End Select

            Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Message, Focar_Fechar:=Ctrl)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True
            ' Only the Placa field gets a message and dialog here; other field names just mark the
            ' save as failed.
            If ex.Nome_Campo = "Placa" Then
                Ctrl = Me.Placa_Frete_Proprio
                Dim Mensagem_Erro As String = "O campo placa deve estar em um dos seguintes formatos: XXX9999, XXX999, XX9999 ou XXXX999"
                Me.Placa_Frete_Proprio.Mensagem_Erro = Mensagem_Erro
                Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", Mensagem_Erro, Focar_Fechar:=Ctrl)
            End If

        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dim Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Message, Focar_Fechar:=Ctrl)
        End Try
    End Sub

#End Region

#Region " Busca de FUNCIONÁRIOS "

    Private Sub Responsavel_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Responsavel_Busca.Clicou_Lupa
        ' Any earlier search window is dropped before a fresh one is built with three template
        ' names and "Nome" as the search field.
        _Pesquisa_Responsavel = Nothing
        _Pesquisa_Responsavel = New Tela_Busca_Simples(Of
                                                   S9DbContext,
                                                   Funcionarios,
                                                   Funcionarios,
                                                   Classe_Funcionarios,
                                                   Tela_Funcionarios)(
                                                  "Funcionários - Busca",
                                                  {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                  "",
                                                  "",
                                                  "Nome",
                                                  New Tela_Funcionarios_Busca_Filtro With {.Nao_Altera_Filtro = True})
        AddHandler _Pesquisa_Responsavel.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                               ' Employee photos are loaded only while the complete
                                                               ' template is in use.
                                                               _Pesquisa_Responsavel.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                                           End Sub
        ' The filter is reset, then limited to active employees, three rows per page.
        Dim FI = _Pesquisa_Responsavel.Controlador.Controlador_Filtro
        FI.Limpar_Propriedades()
        FI.Todos_Ativo_Inativo = False
        FI.Ativo = True
        FI.Registros_Pagina = 3
        FI = Nothing

        ' The search opens inside the parent's search screen, prefilled with the current text of
        ' Responsavel_Busca.
        _Pesquisa_Responsavel.Abrir_Selecao(
            _Tela_Pai.Tela_Busca.Tela_Raiz,
            _Tela_Pai.Tela_Busca.Tela_Em_Si,
            Me.Observacao_Frete_Proprio,
            Me.Responsavel_Busca.Text,
            New Thickness(0, 0, 0, 0),
            Me.Responsavel_Busca,
            False, True, True, True)
    End Sub

    Private Sub _Pesquisa_Responsavel_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Responsavel.Terminou_Pesquisa
        ' Searches stay disabled while key, saved value and detail are written, and are re-enabled
        ' afterward whether the search was cancelled or not.
        Controlador.Responsavel.Desabilita_Buscas = True
        If Entidade_Selecionada IsNot Nothing Then
            ' The displayed key is the employee's Codigo, the saved value its Ordem and the detail
            ' its Nome.
            Controlador.Responsavel.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Responsavel.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Responsavel.Valor_Detalhe = Entidade_Selecionada.Nome
            ' Raises the property change so bindings on Responsavel show the new employee.
            Me.Controlador.Envia_Propriedade_Alterada("Responsavel")
        End If
        Controlador.Responsavel.Desabilita_Buscas = False

        _Pesquisa_Responsavel = Nothing
    End Sub

#End Region

End Class
