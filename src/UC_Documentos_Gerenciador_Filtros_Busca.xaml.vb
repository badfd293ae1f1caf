' A search-filter panel for the documents manager: it takes an employee and an overdue-only
' choice, runs the controller's search behind a circular wait indicator, and fades itself out once
' that search reports completion. The chosen employee and situation are not kept here but in the
' filter controller reached through Tela_Pai.Tela_Pai, so picking, clearing and searching all read
' or write there. Tela_Pai must be set before use, because it also supplies the controller whose
' Pesquisa_Concluida event ends the wait. F11, F5 and Escape act as the Search, Clear and Back
' buttons.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls

Public Class UC_Documentos_Gerenciador_Filtros_Busca
    Inherits UserControl
    Private _Tela_Pai As Tela_Documentos_Gerenciador
    ''' <summary>
    ''' Setting the parent also takes its controller; as _Controlador is WithEvents, that assignment
    ''' moves the Pesquisa_Concluida handler to the new instance, while setting Nothing keeps the
    ''' old controller.
    ''' </summary>
    Public Property Tela_Pai As Tela_Documentos_Gerenciador
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Documentos_Gerenciador)
            _Tela_Pai = value
            If Not _Tela_Pai Is Nothing Then
                _Controlador = _Tela_Pai.Controlador
            End If
        End Set
    End Property
    ''' <summary>
    ''' Set only between Insere_Espera_Circular_Pesquisa and Remove_Espera_Circular_Pesquisa, so the
    ''' completion handler uses it to tell whether this panel's search is in progress.
    ''' </summary>
    Dim _Espera_Circular_Pesquisa As Espera_Circular
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Private WithEvents _Controlador As Classe_Documentos_Manutencao

    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' The UI work is queued on the dispatcher so it runs on the control's thread; a completion
    ''' arriving when no indicator exists does nothing.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True
        Dispatcher.BeginInvoke(
            Sub()
                ' The search this panel started is over: the panel gives way to the documents found.
                If _Espera_Circular_Pesquisa Is Nothing Then Exit Sub
                Remove_Espera_Circular_Pesquisa(Sub() B_Voltar_Documento_Click())
            End Sub)
    End Sub

    Private Sub B_Voltar_Documento_Click() Handles B_Voltar_Documento.Click
        ' Fades the panel out over 300 and, in the callback, returns focus to the parent's search
        ' button.
        Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.B_Buscar.Focus(), False, Nothing)
    End Sub
    Private Sub B_Buscar_Documento_Click() Handles B_Buscar_Documento.Click
        ' The indicator is shown before Pesquisar so the completion handler finds it; If(..., 0)
        ' with Val turns a Nothing Valor_Salvar into 0 and a stored "12" into 12.
        Insere_Espera_Circular_Pesquisa()
        ' The employee and situation chosen in this panel (the register's filter) are those of the documents searched.
        _Controlador.Ordem_Funcionario = CInt(Val(If(Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Salvar, 0)))
        _Controlador.Somente_Vencidas = Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Tipo_Vencidas
        _Controlador.Pesquisar()
    End Sub

    Private Sub Funcionario_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario_Busca.Clicou_Lupa
        ' Each magnifier click builds a new employee search with three templates, the simple and
        ' medium ones and the complete one that loads photos.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                                                             {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                                             Nome_Campo_Relevante:="Nome",
                                                                                                                                             UserControl_Filtro:=New Tela_Funcionarios_Busca_Filtro,
                                                                                                                                             Ultimos_Acessados_Titulo:="Últimos Acessados"
        )
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, AddressOf Funcionarios_Template_Alterado
        ' The search opens over the root screen and starts from the text already typed in
        ' Funcionario_Busca.
        _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Pai.Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Em_Si_Buscas_Documentos, Combo_Situacao, Funcionario_Busca.Text)
    End Sub
    ''' <summary>
    ''' A cancel or an empty selection leaves the filter and the search reference as they were;
    ''' otherwise Ordem, Codigo and Apelido are written with Desabilita_Buscas raised, then lowered.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        If Cancelado = True Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub
        _Pesquisa_Funcionarios = Nothing
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Desabilita_Buscas = True
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Desabilita_Buscas = False
    End Sub

    ''' <summary>
    ''' Resets to no employee and all situations, so the next search sends employee 0 and
    ''' Somente_Vencidas False.
    ''' </summary>
    Private Sub B_Limpar_Documento_Click() Handles B_Limpar_Documento.Click
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Chave = 0
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Salvar = 0
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario.Valor_Detalhe = ""
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Tipo_Todas = True
        Tela_Pai.Tela_Pai.Controlador.Controlador_Filtro.Tipo_Vencidas = False
    End Sub

    ''' <summary>
    ''' Handled is set first and restored only in Case Else, so unused keys keep routing; each
    ''' shortcut works only while its button is enabled.
    ''' </summary>
    Private Sub Tela_Documentos_Manutencao_Busca_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F11
                If B_Buscar_Documento.IsEnabled = True Then B_Buscar_Documento_Click()
            Case Key.F5
                If B_Limpar_Documento.IsEnabled = True Then B_Limpar_Documento_Click()
            Case Key.Escape
                If B_Voltar_Documento.IsEnabled = True Then B_Voltar_Documento_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' A new indicator is built on every call, replacing any earlier reference.
    ''' </summary>
    Sub Insere_Espera_Circular_Pesquisa()
        _Espera_Circular_Pesquisa = New Espera_Circular
        Exibir_Tela(_Espera_Circular_Pesquisa, Tela_Raiz_Buscas_Documentos, Tela_Em_Si_Buscas_Documentos, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub
    ''' <summary>
    ''' The field is cleared as soon as the fade starts, so a repeated completion exits early;
    ''' Callback runs once the fade ends.
    ''' </summary>
    Sub Remove_Espera_Circular_Pesquisa(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)
        Ocultar_Tela(_Espera_Circular_Pesquisa, 300, 0, True, Callback, False, Nothing)
        _Espera_Circular_Pesquisa = Nothing
    End Sub

    ''' <summary>
    ''' Photos are searched only while the complete template is selected.
    ''' </summary>
    Private Sub Funcionarios_Template_Alterado(send As Object, Nome_Template As String)
        _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
    End Sub
End Class
