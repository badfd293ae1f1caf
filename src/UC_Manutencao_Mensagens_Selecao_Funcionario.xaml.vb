' Hosts an employee picker for the message maintenance screen: typing a search term fills a list
' box with matching employees and their message counts, and picking one exposes its number and
' nickname. Pesquisar shows a spinner and starts Pesquisa, which queries the database on a worker
' thread, refills the shared Lista and then rebinds the list box and removes the spinner on the UI
' thread. Selecting a row updates the two public properties, raising PropertyChanged, and the
' select button returns control to the parent screen.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente


Partial Public Class UC_Manutencao_Mensagens_Selecao_Funcionario
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Parent screen passed to the constructor; used only to close this picker when the select
    ''' button is clicked.
    ''' </summary>
    Dim _Tela_Pai As Tela_Manutencao_Mensagens

    ''' <summary>
    ''' Backing list bound to the list box; it is filled in place by Pesquisa rather than replaced,
    ''' so the binding must be reset to show new contents.
    ''' </summary>
    Dim _Lista As New List(Of Funcionarios)

    Dim _Controlador_Mensagens As Classe_Mensagens
    Dim _Controlador_Pastas As Classe_Funcionarios_Pastas_Mensagens

    ''' <summary>
    ''' Zero until a row is selected; it keeps the last selection even when the list is refreshed.
    ''' </summary>
    Dim _Funcionario_Selecionado As Integer = 0
    Dim _Nome_Selecionado As String = ""

    ''' <summary>
    ''' Single spinner instance reused by every search; while it has a parent, a search is treated
    ''' as still running.
    ''' </summary>
    Dim _Tela_Loading As New Espera_Circular

    Public Property Funcionario_Selecionado As Integer
        Get
            Return _Funcionario_Selecionado
        End Get
        Set(ByVal Novo_Valor As Integer)
            _Funcionario_Selecionado = Novo_Valor
            Envia_Propriedade_Alterada("Funcionario_Selecionado")
        End Set
    End Property

    Public Property Nome_Selecionado As String
        Get
            Return _Nome_Selecionado
        End Get
        Set(ByVal Novo_Valor As String)
            _Nome_Selecionado = Novo_Valor
            Envia_Propriedade_Alterada("Nome_Selecionado")
        End Set
    End Property


    ''' <summary>
    ''' Lets the projected query results live in a List(Of Funcionarios) while also carrying a
    ''' per-employee message count; only Ordem, Apelido and Total are filled.
    ''' </summary>
    Private Class Funcionarios_Helper
        Inherits Funcionarios

        Public Property Total As Integer

    End Class

    ''' <summary>
    ''' Lazily creates the list, so callers never receive Nothing.
    ''' </summary>
    Private Property Lista As List(Of Funcionarios)
        Get
            If _Lista Is Nothing Then
                _Lista = New List(Of Funcionarios)
            End If
            Return _Lista
        End Get
        Set(value As List(Of Funcionarios))
            If Not _Lista.Equals(value) Then
                _Lista = value
            End If
        End Set
    End Property


    Private Property Controlador_Mensagens As Classe_Mensagens
        Get
            If _Controlador_Mensagens Is Nothing Then
                _Controlador_Mensagens = New Classe_Mensagens
            End If
            Return _Controlador_Mensagens
        End Get
        Set(value As Classe_Mensagens)
            If Not _Controlador_Mensagens.Equals(value) Then
                _Controlador_Mensagens = value
            End If
        End Set
    End Property

    Private Property Controlador_Pastas As Classe_Funcionarios_Pastas_Mensagens
        Get
            If _Controlador_Pastas Is Nothing Then
                _Controlador_Pastas = New Classe_Funcionarios_Pastas_Mensagens
            End If
            Return _Controlador_Pastas
        End Get
        Set(value As Classe_Funcionarios_Pastas_Mensagens)
            If Not _Controlador_Pastas.Equals(value) Then
                _Controlador_Pastas = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Binds the list box to the still-empty list right away, so a later rebind only has to swap
    ''' the same reference back in.
    ''' </summary>
    Public Sub New(Tela_Pai As Tela_Manutencao_Mensagens)
        InitializeComponent()
        _Tela_Pai = Tela_Pai
        ListBox_Funcionarios.DataContext = Lista
    End Sub
    ''' <summary>
    ''' Async Sub, so callers cannot await it and any failure is shown here instead. The query, the
    ''' list refill and the counting all run inside Task.Run, off the UI thread.
    ''' </summary>
    Public Async Sub Pesquisa(Texto As String)
        Try
        Await Task.Run(Sub()
                           Dim Lista_Temporaria As IQueryable(Of Funcionarios_Helper)
                           Dim Conexao = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                           ' An employee matches when any of seven text fields contains the search
                           ' text, and only Ordem and Apelido are projected into the helper type.
                           Lista_Temporaria = (From Funcionario In Conexao.Set(Of Funcionarios)()
                                               Select Funcionario
                                                   Where (Funcionario.Nome.Contains(Texto) _
                                                       Or Funcionario.Apelido.Contains(Texto) _
                                                       Or Funcionario.Bairro.Contains(Texto) _
                                                       Or Funcionario.Cargo.Contains(Texto) _
                                                       Or Funcionario.Cidade.Contains(Texto) _
                                                       Or Funcionario.Endereco.Contains(Texto) _
                                                       Or Funcionario.Estado.Contains(Texto)) _
                                               Select New [Funcionarios_Helper] With {.Ordem = Funcionario.Ordem, .Apelido = Funcionario.Apelido})

                           If Ambiente.Sistema.Habilita_Limitacao_Funcionario_Oticas_Telbelor = True Then
                               Lista_Temporaria = (From Funcionario In Conexao.Set(Of Funcionarios)()
                                               Select Funcionario
                                                   Where (Funcionario.Nome.Contains(Texto) _
                                                       Or Funcionario.Apelido.Contains(Texto) _
                                                       Or Funcionario.Bairro.Contains(Texto) _
                                                       Or Funcionario.Cargo.Contains(Texto) _
                                                       Or Funcionario.Cidade.Contains(Texto) _
                                                       Or Funcionario.Endereco.Contains(Texto) _
                                                       Or Funcionario.Estado.Contains(Texto)) _
                                               Select New [Funcionarios_Helper] With {.Ordem = Funcionario.Ordem, .Apelido = Funcionario.Apelido})
                           End If

                           ' Cleared and refilled in place, so the reference bound to the list box
                           ' stays the same.
                           Lista.Clear()
                           Lista.AddRange(Lista_Temporaria.AsEnumerable)

                           ' One count query per employee: for example, an employee with Ordem 7
                           ' and three rows in Mensagens whose Ordem_Funcionario is 7 gets Total =
                           ' 3.
                           For Each Funcionario In Lista
                               Dim Ordem_Pasta As Integer = 0 'Padronizo para Caixa de Entrada a pasta que o usuário vê
                               Dim Lista_Pastas_Funcionarios_Mensagens As New ObservableCollection(Of Funcionarios_Pastas_Mensagens) 'Coleção que vai armazenar todas as pastas que vou exibir no TreeView
                               Dim Funcionario_Selecionado As New Integer
                               Funcionario_Selecionado = Funcionario.Ordem

                               Dim Lista_Mensagens = (From Mensagem In Conexao.Set(Of Mensagens)() Where Mensagem.Ordem_Funcionario = Funcionario_Selecionado)
                               Dim Total As Integer = Lista_Mensagens.Count
                               ' This cast succeeds because every item just added came from the
                               ' Funcionarios_Helper projection.
                               CType(Funcionario, Funcionarios_Helper).Total = Total

                           Next
                       End Sub)

        Catch ex As Exception
            ' After the Await, execution resumes on the UI context, so the dialog is opened from
            ' there with the message of whatever failed during the search.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Buscar)
        Finally
        ' Runs on success and on failure. Setting DataContext to Nothing and back forces the list
        ' box to re-read the list, since a plain List raises no change notifications. Removing the
        ' spinner clears the guard checked in Pesquisar.
        Dispatcher.Invoke(Sub()
                              ListBox_Funcionarios.DataContext = Nothing
                              ListBox_Funcionarios.DataContext = Lista
                              Grid_Espera.Children.Remove(_Tela_Loading)
                          End Sub)
        End Try
    End Sub
    ''' <summary>
    ''' Entry point for searches; an empty default text is passed unchanged to the filter.
    ''' </summary>
    Public Sub Pesquisar(Optional Texto_Funcionario As String = "")
        ' Ignores the request while the spinner is still attached, so two searches never refill
        ' Lista at once.
        If _Tela_Loading.Parent IsNot Nothing Then Exit Sub
        Grid_Espera.Children.Add(_Tela_Loading)
        _Tela_Loading.Exibir(200, 0, Nothing, True)
        Pesquisa(Texto_Funcionario)
    End Sub


    Private Sub ListBox_Funcionarios_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBox_Funcionarios.SelectionChanged
        ' SelectedValue is Nothing when the selection is cleared, for example during a rebind; in
        ' that case the previous selection is kept.
        Dim Selecionado As Funcionarios = CType(ListBox_Funcionarios.SelectedValue, Funcionarios)
        If Selecionado Is Nothing Then Exit Sub
        Funcionario_Selecionado = Selecionado.Ordem
        Nome_Selecionado = Selecionado.Apelido
    End Sub

    Private Sub Button_Selecionar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Selecionar.Click
        ' Only asks the parent to close the picker; the chosen employee remains available through
        ' Funcionario_Selecionado and Nome_Selecionado.
        _Tela_Pai.Remove_Selecao_Funcionario()
    End Sub

    ''' <summary>
    ''' Raised by the search box's magnifier, using its current text as the filter.
    ''' </summary>
    Private Sub Buscar_Clicou_Lupa() Handles Buscar.Clicou_Lupa
        Pesquisar(Buscar.Text)
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with the given property name; used by the setters of the two
    ''' selection properties.
    ''' </summary>
    Private Sub Envia_Propriedade_Alterada(ByVal Texto As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Texto))
    End Sub
End Class
