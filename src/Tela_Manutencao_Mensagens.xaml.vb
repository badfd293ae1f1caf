' A dockable screen for maintaining the message folders of one employee. On construction it reads
' whether the current user is a superuser. A superuser is asked in a dialog whether to maintain
' their own folders or another user's, and any other user has their own folders loaded at once.
' Pesquisar loads the folders in a background task, can filter them by name and rebinds the tree.
' The employee selector and the panel that sets what to keep are placed on Grid_Espera above a
' gray wait layer while Grid_Conteudo is disabled, and the public Remove_ methods take them down
' and search again for _Funcionario_Selecionado.
Imports S9_Classes.Recursividade
Imports System.Data.SqlClient
Imports S9_Classes
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Partial Public Class Tela_Manutencao_Mensagens
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel


    'Controladores
    Private _Tela_Pai As TelaProcessosAcoplavel
    Private _Selecao_Funcionario As UC_Manutencao_Mensagens_Selecao_Funcionario
    Private _Tela_Espera As New Espera_Cinza
    Private _Define_Manter As UC_Manutencao_Mensagens_Define_Manter
    Private _Tela_Loading As New Espera_Circular
    Private _Controlador_Mensagens As Classe_Mensagens
    Private _Controlador_Pastas As Classe_Funcionarios_Pastas_Mensagens
    Private _Controlador_Funcionarios As Classe_Funcionarios
    ''' <summary>
    ''' The controller is created on first read, so the getter never returns Nothing even if no
    ''' value was ever assigned.
    ''' </summary>
    Private Property Controlador_Mensagens As Classe_Mensagens
        Get
            If _Controlador_Mensagens Is Nothing Then _Controlador_Mensagens = New Classe_Mensagens
            Return _Controlador_Mensagens
        End Get
        Set(value As Classe_Mensagens)
            If Not _Controlador_Mensagens.Equals(value) Then _Controlador_Mensagens = value
        End Set
    End Property
    Private Property Controlador_Pastas As Classe_Funcionarios_Pastas_Mensagens
        Get
            If _Controlador_Pastas Is Nothing Then _Controlador_Pastas = New Classe_Funcionarios_Pastas_Mensagens
            Return _Controlador_Pastas
        End Get
        Set(value As Classe_Funcionarios_Pastas_Mensagens)
            If Not _Controlador_Pastas.Equals(value) Then _Controlador_Pastas = value
        End Set
    End Property
    Private Property Controlador_Funcionarios As Classe_Funcionarios
        Get
            If _Controlador_Funcionarios Is Nothing Then _Controlador_Funcionarios = New Classe_Funcionarios
            Return _Controlador_Funcionarios
        End Get
        Set(value As Classe_Funcionarios)
            If Not _Controlador_Funcionarios.Equals(value) Then _Controlador_Funcionarios = value
        End Set
    End Property

    'Objetos 
    Private _Lista As New List(Of S9_Classe_Dados.Funcionarios_Pastas_Mensagens)
    ''' <summary>
    ''' The tree is bound to this list. Pesquisar can replace it with a filtered copy, so the tree
    ''' must be rebound after each search instead of relying on the old binding.
    ''' </summary>
    Private Property Lista As List(Of S9_Classe_Dados.Funcionarios_Pastas_Mensagens)
        Get
            If _Lista Is Nothing Then _Lista = New List(Of S9_Classe_Dados.Funcionarios_Pastas_Mensagens)
            Return _Lista
        End Get
        Set(value As List(Of S9_Classe_Dados.Funcionarios_Pastas_Mensagens))
            If Not _Lista.Equals(value) Then _Lista = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the Ordem of the employee whose folders are shown. It is set by the constructor, the
    ''' dialog choice or the selector, and it is reused by every later reload and passed to the keep
    ''' panel.
    ''' </summary>
    Private _Funcionario_Selecionado As Integer

    'Eventos 
    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click
        ' Fades the screen out over 300 ms, and only then asks the parent screen to finish
        ' removing it.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.Conclui_Remover_Manutencao_Mensagens(), False, Nothing)
    End Sub
    Private Sub Button_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Apagar.Click
        'Removendo
        Exibe_Define_Manter()
    End Sub
    ''' <summary>
    ''' Escape acts like the back button.
    ''' </summary>
    Private Sub Tela_Manutencao_Mensagens_KeyDown(sender As Object, e As KeyEventArgs) Handles MyClass.KeyDown
        ' Each key starts as handled so that Escape is consumed here. Every other key is set back
        ' to unhandled so it keeps routing to other controls.
        e.Handled = True

        Select Case e.Key

            Case Key.Escape

                Button_Voltar_Click()

            Case Else
                e.Handled = False
        End Select
    End Sub

    'Construtor 
    Public Sub New(ByRef Tela_Pai As TelaProcessosAcoplavel)

        InitializeComponent()

        _Tela_Pai = Tela_Pai

        ' Gives the tree the initial empty list as its context before the first search finishes.
        TreeView_Pastas.DataContext = Lista

        'Verificando se possui acesso a modificar mensagens
        Dim Contexto As S9_Classe_Dados.S9DbContext = S9_Classe_Dados.S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        ' Reads only the Superusuario flag of the employee record whose Ordem matches the
        ' logged-in user.
        Dim Funcionario =
            (From Func In Contexto.Set(Of S9_Classe_Dados.Funcionarios)()
             Where Func.Ordem = CType(Ambiente.Usuario_Atual.Instancia, S9_Classe_Dados.Funcionarios).Ordem
             Select New With {Func.Superusuario}).FirstOrDefault

        If Funcionario.Superusuario Then
            Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Manutenção de Mensagens", "Como super usuário você pode fazer a manutenção das mensagens de outros usuários." & vbNewLine & "Deseja executar a manutenção das mensagems de outro usuário?",
                                                   {"Somente Minhas", "Outro Usuário"}, {"Estilo_Botao_Gravar", "Estilo_Botao_Busca"},
                                                   False, "Somente_Minhas", Tamanhos_Dialogo_Modal.Medio_Alto, Nothing, Nothing, False, "", True, False)
            ' The constructor returns before the user answers, so on this path the folders are
            ' loaded in Confirmacao_Outro_Usuario.
            AddHandler Dlg.Dialogo_Concluido, AddressOf Confirmacao_Outro_Usuario
        Else
            ' Any other user keeps up his own folders.
            _Funcionario_Selecionado = Ambiente.Usuario_Atual.Instancia.Ordem
            Pesquisar(_Funcionario_Selecionado)
        End If

    End Sub
    ''' <summary>
    ''' The choice is matched by the button's caption text. Only the exact caption "Outro Usuário"
    ''' opens the selector, and any other outcome loads the current user's own folders.
    ''' </summary>
    Private Sub Confirmacao_Outro_Usuario(ByVal Dlg As Dialogo, ByVal e As Dialogo_Concluido_EventArgs)
        ' Determinando se o botão é ok.
        If Dlg.Botao_Selecionado = "Outro Usuário" Then

            'Exibindo tela de selecao de usuario
            Exibe_Selecao_Usuario()

        Else 'Somente Minhas Pastas

            'Defindo padrão de usuario selecionado
            _Funcionario_Selecionado = Ambiente.Usuario_Atual.Instancia.Ordem
            Pesquisar(_Funcionario_Selecionado)
            'Focando Arvore
            TreeView_Pastas.Focus()
        End If
    End Sub

    'Funções 
    Public Async Sub Pesquisar(ByVal Ordem_Funcionario As Integer, Optional ByVal Nome_Pasta As String = "")
        'Exibindo tela de carregamento
        Grid_Espera.Children.Add(_Tela_Loading)
        ' The circular loading overlay is added and shown before the wait, so it covers the tree
        ' during the background search.
        _Tela_Loading.Exibir(200, 0, Nothing, True)
        'Buscando as pastas do funcionário
        Await Task.Run(Sub() Pesquisa(Ordem_Funcionario, Nome_Pasta))
        'Filtrando pelo nome da pasta
        If Nome_Pasta <> "" Then
            ' Case-insensitive substring match through ToUpper, and "Minhas Pastas" is always
            ' kept. For example, the filter "venda" keeps "Vendas 2" and "Minhas Pastas" but drops
            ' "Compras".
            Lista = Lista.Where(Function(Pasta) Pasta.Nome.ToUpper().Contains(Nome_Pasta.ToUpper()) Or Pasta.Nome = "Minhas Pastas").ToList()
        End If
        'Atualizando a árvore e removendo tela de carregamento
        _Tela_Loading.Ocultar(200, 0, Sub()
                                          ' Clearing the context first forces the tree to rebind,
                                          ' even when Lista is the same instance as before.
                                          TreeView_Pastas.DataContext = Nothing
                                          TreeView_Pastas.DataContext = Lista
                                          Grid_Espera.Children.Remove(_Tela_Loading)
                                      End Sub, True)
    End Sub

    Private Sub Exibe_Selecao_Usuario()

        'Inicializando tela de seleção do usuario
        _Selecao_Funcionario = New UC_Manutencao_Mensagens_Selecao_Funcionario(Me)
        Texto_Transparente_Funcionario.DataContext = _Selecao_Funcionario
        ' Disabling the content keeps input away from the tree while an overlay is open.
        Grid_Conteudo.IsEnabled = False
        Grid_Espera.Children.Add(_Tela_Espera)
        Grid_Espera.Children.Add(_Selecao_Funcionario)

        _Tela_Espera.Exibir(200, 0, Nothing, True)
        ' Focus goes to the search box in the completion callback, so after the show animation.
        _Selecao_Funcionario.Exibir(200, 0, Sub() _Selecao_Funcionario.Buscar.Focus(), True)

    End Sub

    ''' <summary>
    ''' The grid cleanup waits for the fade-out, but the selected employee is read and the search
    ''' starts right away, without waiting for the animation.
    ''' </summary>
    Public Sub Remove_Selecao_Funcionario()
        'Removendo tela de espera
        _Tela_Espera.Ocultar(200, 0, Sub()
                                         'Removendo de tela
                                         Grid_Conteudo.IsEnabled = True
                                         Grid_Espera.Children.Remove(_Selecao_Funcionario)
                                         Grid_Espera.Children.Remove(_Tela_Espera)
                                     End Sub, True)
        'Removendo tela de seleção do funcionário
        _Selecao_Funcionario.Ocultar(200, 0, Nothing, True)
        'Pegando o funcionario selecionado
        _Funcionario_Selecionado = _Selecao_Funcionario.Funcionario_Selecionado
        Pesquisar(_Funcionario_Selecionado)
    End Sub
   
    ''' <summary>
    ''' Unlike the selector path, here the search runs inside the fade-out callback, so the folder
    ''' totals reload only after the gray layer is gone.
    ''' </summary>
    Public Sub Remove_Define_Manutencao()
        'Removendo tela de manutenção
        'Removendo tela de espera
        _Tela_Espera.Ocultar(200, 0, Sub()
                                         'Removendo de tela
                                         Grid_Conteudo.IsEnabled = True
                                         Grid_Espera.Children.Remove(_Define_Manter)
                                         Grid_Espera.Children.Remove(_Tela_Espera)
                                         'Passando por toda a lista atualizando os registros.
                                         Pesquisar(_Funcionario_Selecionado)
                                     End Sub, True)
        'Removendo tela de escolha do que continuar
        _Define_Manter.Ocultar(200, 0, Nothing, True)
    End Sub
    Private Sub Exibe_Define_Manter()
        ' The panel opens only for a selected folder with at least one message. For example, a
        ' folder whose Total is 0 exits here and nothing is shown.
        If TreeView_Pastas.SelectedValue Is Nothing Then Exit Sub
        Dim Pasta As S9_Classe_Dados.Funcionarios_Pastas_Mensagens = CType(TreeView_Pastas.SelectedValue, S9_Classe_Dados.Funcionarios_Pastas_Mensagens)
        If Pasta Is Nothing Then Exit Sub
        If Pasta.Total <= 0 Then Exit Sub
        'Inicializando tela de definição do que manter
        _Define_Manter = New UC_Manutencao_Mensagens_Define_Manter(Me, Controlador_Mensagens, Pasta.Nome, Pasta.Total, _Funcionario_Selecionado)
        Grid_Conteudo.IsEnabled = False
        Grid_Espera.Children.Add(_Tela_Espera)
        Grid_Espera.Children.Add(_Define_Manter)

        _Tela_Espera.Exibir(200, 0, Nothing, True)
        _Define_Manter.Exibir(200, 0, Sub() _Define_Manter.Button_Continuar.Focus(), True)

    End Sub

End Class
