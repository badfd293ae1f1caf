' Generic search screen that lists entity rows through a lazily created controller and hands the
' rows the user picks back to its caller. The constructor stores the product, binds the screen to
' itself, asks the subclass to build the grid columns and then runs the search, so an overriding
' Pesquisar can already read Prod_Serv. Selecting passes a copy of the grid's selected rows to
' Levanta_Selecionou_Entidade and hides the screen. Closing through the control buttons raises
' Cancelou and hides the screen instead of closing it; Escape calls that buttons control's Fechar.
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRioControls
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes

Public MustInherit Class Tela_Detalhe_Tipo_Prod(Of Entidade_Tipo_Prod As {JaltaRio_Classe_Dados.BindableBase, INotifyPropertyChanged, New}, Tipo_Controlador As {S9Classe_Dados(Of Entidade_Tipo_Prod), New})
    Inherits Tela_Detalhe_Tipo_Prod
    Implements INotifyPropertyChanged
#Region "Campos"
    ''' <summary>
    ''' The constructor writes this directly, before DataContext is set, so no change notice is
    ''' raised there; later writes go through the Prod_Serv setter.
    ''' </summary>
    Dim _Prod_Serv As S9_Classe_Dados.View_Prod_Serv_Resumido_Saida
#End Region


#Region "Eventos"
    Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Sub Levanta_PropertyChanged(Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub

    Protected Sub Levanta_Cancelou()
        RaiseEvent Cancelou()
    End Sub
#End Region

#Region "Propriedades"

    Public MustOverride ReadOnly Property Texto_Cabecalho As String

    Public Property Prod_Serv As View_Prod_Serv_Resumido_Saida
        Get
            Return _Prod_Serv
        End Get
        Set(value As View_Prod_Serv_Resumido_Saida)
            _Prod_Serv = value
            ' The string must match the property name for bindings on Prod_Serv to refresh.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Prod_Serv"))
        End Set
    End Property

    Private _columnResources As ResourceDictionary
    Public ReadOnly Property Dicionario_Colunas As ResourceDictionary
        Get
            ' The column resources are loaded from the resource assembly on the first read and
            ' reused on every later read.
            If _columnResources Is Nothing Then
                Dim uriDicionario As New Uri("/S9_Recursos;component/Colunas/Tela_Detalhe_Tipo_Prod.xaml", UriKind.Relative)
                _columnResources = Application.LoadComponent(uriDicionario)
            End If
            Return _columnResources
        End Get
    End Property

    Protected WithEvents _Controlador As Tipo_Controlador
    Public ReadOnly Property Controlador As Tipo_Controlador
        Get
            ' The controller is built on the first read; the New constraint on Tipo_Controlador is
            ' what lets Activator create it without arguments.
            If _Controlador Is Nothing Then
                _Controlador = Activator.CreateInstance(Of Tipo_Controlador)
            End If
            Return _Controlador
        End Get
    End Property
#End Region

#Region "Eventos"
    Event Cancelou()

#End Region

#Region "Construtores"
    Public Sub New(Prod_Serv As View_Prod_Serv_Resumido_Saida)
        ' Essa chamada é requerida pelo designer.
        InitializeComponent()

        ' O código que é adicionador após a chamada InitializeComponent() está 
        ' localizado abaixo.

        _Prod_Serv = Prod_Serv

        ' Muito importante essa definição. O WPF em produção e lançamento não possui mais
        ' os binds em  modo déf, é necessário utilizar dessa forma para validar e atualizar
        Me.DataContext = Me

        ' Columns are built before the first search, and _Prod_Serv is already set at this point
        ' because overrides of Pesquisar may read it.
        Criar_Colunas_Data_Grid()
        Pesquisar()
    End Sub


#End Region

#Region "Rotinas"
    Protected Overridable Sub Pesquisar()
        Me.Controlador.Executa_Pesquisa(Nothing, CAMPOS_FILTRO.Especifico.RESULTADO_ENXUTO)
    End Sub

    Protected Overridable Sub Selecionar()

        ' With nothing selected, nothing is raised and the screen stays open.
        If DataGrid_Dados.SelectedItems.Count <= 0 Then Exit Sub
        ' The new list copies the selection, so later changes to the grid's selection do not alter
        ' what was passed on.
        Levanta_Selecionou_Entidade(New List(Of Object)(DataGrid_Dados.SelectedItems))
        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    Protected MustOverride Sub Criar_Colunas_Data_Grid()

#End Region

#Region "Eventos dos componentes"
    Private Sub Tela_Detalhe_Tipo_Prod_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.B_Selecionar.Focus()
    End Sub


    Private Sub B_Selecionar_Click(sender As Object, e As RoutedEventArgs) Handles B_Selecionar.Click
        Selecionar()
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' The close is cancelled here and replaced by raising Cancelou and hiding the screen.
        e.Cancelar = True
        Levanta_Cancelou()
        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub DataGrid_Dados_Mouse_DoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles DataGrid_Dados.MouseDoubleClick
        ' With no current item the double click is ignored; otherwise it acts like the Selecionar
        ' button.
        If Me.DataGrid_Dados.SelectedItem Is Nothing Then Exit Sub
        Selecionar()
    End Sub

    Private Sub Tela_Detalhe_Tipo_Prod_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        ' Handled is set first and cleared for every key except Escape, so only Escape is consumed
        ' here.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

End Class
