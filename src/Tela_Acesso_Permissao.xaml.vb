' Lets a user unlock an action by choosing an employee (and, when shown, a branch) and typing a
' password, validating them through a Classe_Login controller that also serves as the DataContext.
' The controller's Validou_Usuario event is re-raised to the host with a ByRef flag that can keep
' the screen open; otherwise the screen hides itself and raises Tela_Fechou once the hide
' animation ends. Escape and F2 act as the back and confirm buttons. Opening the employee search
' can first grow a host element to 900 by 500, keeping its previous size in fields so the size can
' be restored when the search ends. A picked employee is then written into the controller's
' employee detail.
Imports System.Data.Entity
Imports System.Data.Linq.SqlClient
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados.Detalhes_Sub_Tabela
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Public Class Tela_Acesso_Permissao

    ''' <summary>
    ''' Cancelar_Fechamento is ByRef so any handler can set it to True and stop the screen from
    ''' hiding after a successful validation.
    ''' </summary>
    Public Event Validou_Usuario(ByVal Super_Usuario As Boolean, ByVal Permissoes As ObjectModel.ObservableCollection(Of S9_Classe_Dados.Funcionarios_Conf), ByVal Ordem_Usuario As Integer, ByRef Cancelar_Fechamento As Boolean)
    Public Event Saiu_Sem_Validar()
    Public Event Tela_Fechou()

#Region "Propriedades"

    ''' <summary>
    ''' Fixed origin value passed to Gravar_Log by Grava_Log, so every entry written here is tagged
    ''' with this screen.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.Acesso_Permissao
        End Get
    End Property

    Private WithEvents _Controlador As Classe_Login

    ''' <summary>
    ''' Grid que representa a "base" da maioria das telas.
    ''' </summary>
    ''' <remarks></remarks>
    Private _Tela_Raiz As Grid

    '/// <summary>
    '/// Uma intancia do objeto que realiza a pesquisa de produtos.
    '/// </summary>
    '/// <remarks></remarks>
    Private WithEvents _Pesquisa_Funcionario As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' Optional element resized around the employee search; when it is Nothing the search opens
    ''' with no resizing.
    ''' </summary>
    Private _Janela_Expandir As FrameworkElement = Nothing
    ''' <summary>
    ''' Size of Janela_Expandir taken just before it is grown, and read back by
    ''' _Pesquisa_Funcionario_Terminou_Pesquisa to shrink it again.
    ''' </summary>
    Private _Janela_Altura_Original As Double
    Private _Janela_Largura_Original As Double

    Public Property Janela_Expandir() As FrameworkElement
        Get
            Return _Janela_Expandir
        End Get
        Set(ByVal value As FrameworkElement)
            _Janela_Expandir = value
        End Set
    End Property

    ''' <summary>
    ''' Duration given to every resize and fade animation on this screen.
    ''' </summary>
    Private _Tempo As Integer = 150

    ''' <summary>
    ''' Loads the resource dictionary at the relative component URI each time it is called and
    ''' returns the entry stored under the given key.
    ''' </summary>
    Private Function Dicionario_Recursos(url As String, item As String)

        Dim rd As ResourceDictionary
        Dim obj_item As Object
        Dim resource_uri As New Uri(url, UriKind.Relative)

        rd = Application.LoadComponent(resource_uri)
        obj_item = New Object

        obj_item = rd(item)
        Return obj_item

    End Function

#End Region

#Region "Construtores"

    Public Sub New(ByVal Tela_Raiz As Grid, ByVal Titulo_Tela As String, Optional ByVal Filtro_Nome_Tela As String = "",
                   Optional ByVal Ordem_Filial As Integer = 0, Optional ByVal Exibe_Filial As Boolean = False, Optional ByVal Janela_Expandir As FrameworkElement = Nothing,
                   Optional ByVal Nome_Estilo_Expander_Busca As String = "", Optional ByVal Nome_Estilo_Borda_Externa As String = "")
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().

        _Tela_Raiz = Tela_Raiz
        _Janela_Expandir = Janela_Expandir

        ' With no root grid from the caller, dialogs and searches are hosted inside this control's
        ' own root grid.
        If _Tela_Raiz Is Nothing Then _Tela_Raiz = Me.Tela_Raiz_Manutencao_Conta_Caderno_Config

        _Controlador = New Classe_Login(Titulo_Tela, Filtro_Nome_Tela, Ordem_Filial, Exibe_Filial, True, False)

        ' The XAML bindings read from the login controller, so the fields and Exibindo_Filial come
        ' from it.
        Me.DataContext = _Controlador

        _Pesquisa_Funcionario = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios",
                                                 "Busca_Completa_Funcionarios"},
                                                Nome_Estilo_Expander_Busca, Nome_Estilo_Borda_Externa,
                                                "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
                                                Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal,
                                                New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        ' Starts the employee search filtered to active employees only, three records per page.
        With _Pesquisa_Funcionario.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' The border style is looked up by the key the caller passed, in the shared Bordas_Shapes
        ' dictionary.
        Border_Externa.Style = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", Nome_Estilo_Borda_Externa)
    End Sub

#End Region

#Region "Controles"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Saiu_Sem_Validar is raised before the hide starts, and Tela_Fechou only when the hide
        ' animation completes.
        RaiseEvent Saiu_Sem_Validar()

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Tela_Fechou(), False, Nothing)
    End Sub

    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        Dim Mensagem_Erro As String
        Dim Objeto_Erro As UIElement = B_Gravar

        ' Only an exception reaches the error display below. A clean Validar is logged and leaves
        ' through Exit Sub.
        Try

            ' PasswordBox.Password is not a bindable property in WPF, so it is copied into the
            ' controller by hand before each validation.
            _Controlador.Senha = Senha.Password

            _Controlador.Validar()

            ' Valor_Detalhe is the display text of the employee detail, so a pick made through the
            ' search is logged by its Apelido.
            Grava_Log("Liberado por " & _Controlador.Detalhe_Funcionario.Valor_Detalhe, Tipo_Log.Login)
            Exit Sub
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Nome_Campo picks the control that gets focus after the message. "Funcionário" also
            ' shows the message on that field, "Senha" only moves focus there, and any other name
            ' leaves focus on B_Gravar.
            Select Case ex.Nome_Campo
                Case "Funcionário"
                    Funcionario.Mensagem_Erro = ex.Message
                    Objeto_Erro = Funcionario
                Case "Senha"
                    Objeto_Erro = Senha
            End Select
            Mensagem_Erro = ex.Message
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Funcionário"
                    Funcionario.Mensagem_Erro = ex.Message
                    Objeto_Erro = Funcionario
                Case "Senha"
                    Objeto_Erro = Senha
            End Select
            Mensagem_Erro = ex.Message
        Catch ex As Exception
            Mensagem_Erro = ex.Message
        End Try

        ' Uses a standalone modal dialog and focuses the faulty control when no root grid is set.
        ' Otherwise it shows the dialog over the root grid and hands Objeto_Erro to it.
        If _Tela_Raiz Is Nothing Then
            Dialogo_Modal.Mostrar("Atenção", Mensagem_Erro, B_Gravar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
            Objeto_Erro.Focus()
        Else
            Dialogo.Exibir(_Tela_Raiz, Me.Tela_Em_Si_Manutencao_Conta_Caderno_Config, "Atenção", _
                           Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Erro, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Triggered by the controller after a successful check. A local flag starts False and is
    ''' handed to the host by reference, and only a host that sets it to True stops the hide.
    ''' </summary>
    Private Sub _Controlador_Validou_Usuario(ByVal Super_Usuario As Boolean, ByVal Permissoes As ObjectModel.ObservableCollection(Of Funcionarios_Conf), ByVal Ordem_Usuario As Integer) Handles _Controlador.Validou_Usuario
        Dim Fechamento_Cancelado As Boolean = False

        RaiseEvent Validou_Usuario(Super_Usuario, Permissoes, Ordem_Usuario, Fechamento_Cancelado)

        If Fechamento_Cancelado = False Then
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Tela_Fechou(), False, Nothing)
        End If
    End Sub

    Private Sub Tela_Acesso_Permissao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled by default; only Escape and F2 are consumed, and Case Else resets it so
        ' other keys keep routing.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                ' A disabled button also disables its shortcut. Focus moves to the button before
                ' its handler runs, as with a mouse click.
                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Acesso_Permissao_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The Static flag lives across calls, so the initial focus is only set on the first Loaded
        ' even if WPF raises Loaded again when the control re-enters the tree.
        Static Carregando As Boolean = False

        If Carregando Then Exit Sub

        Carregando = True

        ' Focus goes to Filial when the controller shows the branch field and to Funcionario
        ' otherwise.
        If _Controlador.Exibindo_Filial Then
            Me.Filial.Focus()
        Else
            Me.Funcionario.Focus()
        End If
    End Sub

#End Region

#Region "Funcionário"

    ''' <summary>
    ''' Without Janela_Expandir the search opens at once. With it, the element (and, for a docked
    ''' screen, the window that owns it) is animated to the search's minimum size, and the search
    ''' opens only when the width animation of Janela_Expandir finishes.
    ''' </summary>
    Private Sub Funcionario_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Funcionario.Clicou_Lupa
        If _Janela_Expandir IsNot Nothing Then
            Dim Parente As FrameworkElement = Me.Janela_Expandir
            Dim ehUsc As Boolean = False
            If TypeOf (Me.Janela_Expandir) Is JaltaRioControls.JaltaRioTela_Acoplavel Then
                Parente = CType(Me.Janela_Expandir, JaltaRioControls.JaltaRioTela_Acoplavel).Janela_Responsavel
                ehUsc = True
            End If

            ' Captured before any animation starts so the pre-search size can be restored later.
            _Janela_Altura_Original = _Janela_Expandir.ActualHeight
            _Janela_Largura_Original = _Janela_Expandir.ActualWidth

            _Pesquisa_Funcionario.MinHeight = 500
            _Pesquisa_Funcionario.MinWidth = 900

            If ehUsc Then

                ' Each completion callback writes the final Height or Width so the new size stays
                ' fixed once the animation stops.
                Modulo_Animacoes.Animar_Altura(Parente, CInt(Parente.ActualHeight), CInt(_Pesquisa_Funcionario.MinHeight), Nothing, _Tempo, 0, Sub()
                                                                                                                                                  Parente.Height = _Pesquisa_Funcionario.MinHeight
                                                                                                                                              End Sub, False)
                Modulo_Animacoes.Animar_Largura(Parente, CInt(Parente.ActualWidth), CInt(_Pesquisa_Funcionario.MinWidth),
                        Nothing, _Tempo, 0, Sub()
                                                Parente.Width = _Pesquisa_Funcionario.MinWidth
                                            End Sub, False)
            End If

            Modulo_Animacoes.Animar_Altura(_Janela_Expandir, CInt(_Janela_Expandir.ActualHeight), CInt(_Pesquisa_Funcionario.MinHeight), Nothing, _Tempo, 0, Sub()
                                                                                                                                                                _Janela_Expandir.Height = _Pesquisa_Funcionario.MinHeight
                                                                                                                                                            End Sub, False)

            Modulo_Animacoes.Animar_Largura(_Janela_Expandir, CInt(_Janela_Expandir.ActualWidth), CInt(_Pesquisa_Funcionario.MinWidth), Nothing, _Tempo, 0, Sub()
                                                                                                                                                              ' The search starts fully transparent and fades in,
                                                                                                                                                              ' so it appears only after the host has reached 900
                                                                                                                                                              ' by 500.
                                                                                                                                                              _Pesquisa_Funcionario.Opacity = 0
                                                                                                                                                              Abrir_Pesquisa_Funcionario()

                                                                                                                                                              JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Funcionario, _Tempo, 0, Nothing, True)

                                                                                                                                                              _Janela_Expandir.Width = _Pesquisa_Funcionario.MinWidth
                                                                                                                                                          End Sub, False)
        Else
            Me.Abrir_Pesquisa_Funcionario()
        End If
    End Sub

    Private Sub Abrir_Pesquisa_Funcionario()
        ' When the LanreTor limitation is on, a mandatory filter keeps only codes inside the
        ' configured range, inclusive at both ends. With a range of 100 to 199, codes 100 and 199
        ' pass and 200 does not.
        If Ambiente.Sistema.Habilita_Limitacao_Funcionario_LanreTor Then
            _Pesquisa_Funcionario.Controlador.Pesquisa_Filtro_Obrigatorio = Function(F) (F.Codigo >= Ambiente.LanreTor_Funciomarios_Faixa.Minima AndAlso F.Codigo <= Ambiente.LanreTor_Funciomarios_Faixa.Maxima)
        End If

        ' Passes the Senha and Funcionario controls and the text already typed in Funcionario to
        ' the search.
        _Pesquisa_Funcionario.Abrir_Selecao(_Tela_Raiz, Tela_Em_Si_Manutencao_Conta_Caderno_Config,
                                             Senha, Funcionario.Text, New Thickness(30, 25, 30, 25), Funcionario, False, True, True, False, True)
    End Sub

#End Region

#Region "Filial"

    Private Sub Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Filial.Clicou_Lupa
        ' The branch search lists only branches whose Ordem is above zero and starts from the text
        ' already typed in Filial.
        Me._Controlador.Detalhe_Filial.Selecionar(_Tela_Raiz, Tela_Em_Si_Manutencao_Conta_Caderno_Config, "Filiais - Busca", Me.Funcionario, Nothing, Me.Filial.Text,
                                                  Function(A) A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Me.Filial, False, False,
                                                  Nothing, Nothing, 0, True, True, True, "")
    End Sub

#End Region

    '/// <summary>
    '/// Seta se deve exibir as fotos (ou nao) dos funcionarios na manutencao.
    '/// </summary>
    '/// <param name="Sender">Quem disparou o evento</param><param name="Nome_Template">O nome do template.</param>
    '/// <remarks></remarks>
    Private Sub _Pesquisa_Funcionario_Alterou_Template(ByVal Sender As Object, ByVal Nome_Template As String) Handles _Pesquisa_Funcionario.Alterou_Template
        ' Photos are fetched only while the Busca_Completa_Funcionarios template is active.
        ' Switching to any other template turns them off.
        _Pesquisa_Funcionario.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
    End Sub

    '/// <summary>
    '/// Quando a pesquisa de funcionario termina, ele repassa as informacoes selecionadas para a tela de login.
    '/// </summary>
    '/// <param name="Cancelado">.</param><param name="Entidade_Selecionada">A entidade selecionada.</param>
    '/// <remarks></remarks>
    Private Sub _Pesquisa_Funcionario_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionario.Terminou_Pesquisa
        ' The size is restored first, even when the search was cancelled, so the host never stays
        ' at the search size.
        If _Janela_Expandir IsNot Nothing Then
            Dim Parente As FrameworkElement = Me.Janela_Expandir
            Dim ehUsc As Boolean = False
            If TypeOf (Me.Janela_Expandir) Is JaltaRioControls.JaltaRioTela_Acoplavel Then
                Parente = CType(Me.Janela_Expandir, JaltaRioControls.JaltaRioTela_Acoplavel).Janela_Responsavel
                ehUsc = True
            End If

            If ehUsc Then
                Modulo_Animacoes.Animar_Altura(Parente, CInt(Parente.ActualHeight), CInt(_Janela_Altura_Original), Nothing, _Tempo, 0, Sub()
                                                                                                                                        Parente.Height = _Janela_Altura_Original
                                                                                                                                    End Sub, False)
                Modulo_Animacoes.Animar_Largura(Parente, CInt(Parente.ActualWidth), CInt(_Janela_Largura_Original), Nothing, _Tempo, 0, Sub()
                                                                                                                                      Parente.Width = _Janela_Largura_Original
                                                                                                                                  End Sub, False)
            End If

            Modulo_Animacoes.Animar_Altura(_Janela_Expandir, CInt(_Janela_Expandir.ActualHeight), CInt(_Janela_Altura_Original), Nothing, _Tempo, 0, Sub()
                                                                                                                                                      _Janela_Expandir.Height = _Janela_Altura_Original
                                                                                                                                                  End Sub, False)
            Modulo_Animacoes.Animar_Largura(_Janela_Expandir, CInt(_Janela_Expandir.ActualWidth), CInt(_Janela_Largura_Original), Nothing, _Tempo, 0, Sub()
                                                                                                                                                    _Janela_Expandir.Width = _Janela_Largura_Original
                                                                                                                                                End Sub, False)
        End If
        ' Or evaluates both sides, and either a cancel or an empty result leaves the current
        ' employee detail unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' The key, saved value and display text are written while Desabilita_Buscas is True, and
        ' the flag is cleared after all three are set.
        Me._Controlador.Detalhe_Funcionario.Desabilita_Buscas = True

        ''Retorna o id do unico selecionado.
        If Entidade_Selecionada IsNot Nothing Then Me._Controlador.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo
        ' The detail keeps Codigo as its key, Ordem as the value to save and Apelido as the text
        ' shown.
        If Entidade_Selecionada IsNot Nothing Then Me._Controlador.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem
        If Entidade_Selecionada IsNot Nothing Then Me._Controlador.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido

        Me._Controlador.Detalhe_Funcionario.Desabilita_Buscas = False
    End Sub

    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Tipo_Log)
        ' Writes an informational entry to the main log under this screen's origin, stamped with
        ' the current branch's Ordem.
        Gravar_Log(Modulo_Log.Principal, Me.Tela_Enum, Tipo, Nivel_Log.Informacao, Descricao, 0, 0, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

End Class
