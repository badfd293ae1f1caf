Imports System.Collections.ObjectModel

''' <summary>
''' Main menu of the program: its items (the built-in Escritorio, Movimento and Cadastros plus those the main
''' window adds) and the work area where the screens are docked. Screens opened from an item are listed in that
''' item's Miniaturas while they are open, docked or undocked.
''' </summary>
Public Class JaltaRioMenu_Principal
    Inherits Menu

    Public Shared ReadOnly Exibindo_Troca_UsuarioProperty As DependencyProperty = DependencyProperty.Register("Exibindo_Troca_Usuario", GetType(Boolean), GetType(JaltaRioMenu_Principal), New PropertyMetadata(False))
    Public Shared ReadOnly Exibindo_InformacoesProperty As DependencyProperty = DependencyProperty.Register("Exibindo_Informacoes", GetType(Boolean), GetType(JaltaRioMenu_Principal), New PropertyMetadata(False))
    Public Shared ReadOnly Conteudo_InicialProperty As DependencyProperty = DependencyProperty.Register("Conteudo_Inicial", GetType(Object), GetType(JaltaRioMenu_Principal), New PropertyMetadata(Nothing, AddressOf Conteudo_Inicial_Alterado))

    Private ReadOnly _Escritorio As New JaltaRioMenu_Principal_Item With {.Name = "Escritorio", .Header = "Escritório"}
    Private ReadOnly _Movimento As New JaltaRioMenu_Principal_Item With {.Name = "Movimento", .Header = "Movimento"}
    Private ReadOnly _Cadastros As New JaltaRioMenu_Principal_Item With {.Name = "Cadastros", .Header = "Cadastros"}
    Private ReadOnly _Telas_Acopladas As New List(Of JaltaRioTela_Acoplavel)
    Private _Item_Anterior As JaltaRioMenu_Principal_Item
    Private _Area_Trabalho As Border

    Public Sub New()
        Items.Add(_Escritorio)
        Items.Add(_Movimento)
        Items.Add(_Cadastros)

        ' Items across the top, the work area below them.
        Dim Modelo As New ControlTemplate(GetType(JaltaRioMenu_Principal))
        Dim Painel As New FrameworkElementFactory(GetType(DockPanel))
        Painel.SetValue(DockPanel.LastChildFillProperty, True)
        Dim Itens As New FrameworkElementFactory(GetType(ItemsPresenter))
        Itens.SetValue(DockPanel.DockProperty, Dock.Top)
        Painel.AppendChild(Itens)
        Dim Area As New FrameworkElementFactory(GetType(Border))
        Area.Name = "PART_Area_Trabalho"
        Painel.AppendChild(Area)
        Modelo.VisualTree = Painel
        Template = Modelo
        ItemsPanel = New ItemsPanelTemplate(New FrameworkElementFactory(GetType(WrapPanel)))
    End Sub

#Region "Items"

    Public ReadOnly Property Escritorio As JaltaRioMenu_Principal_Item
        Get
            Return _Escritorio
        End Get
    End Property

    Public ReadOnly Property Movimento As JaltaRioMenu_Principal_Item
        Get
            Return _Movimento
        End Get
    End Property

    Public ReadOnly Property Cadastros As JaltaRioMenu_Principal_Item
        Get
            Return _Cadastros
        End Get
    End Property

    ''' <summary>The item the user was in before the current screen (set by the screens as they open).</summary>
    Public Property Item_Anterior As JaltaRioMenu_Principal_Item
        Get
            Return _Item_Anterior
        End Get
        Set(value As JaltaRioMenu_Principal_Item)
            _Item_Anterior = value
        End Set
    End Property

    ''' <summary>Finds an item (at any depth) by its name; Nothing when there is none.</summary>
    Public Function Localiza_Item_Por_Nome(Nome As String) As JaltaRioMenu_Principal_Item
        Return Localiza_Item(Items, Nome)
    End Function

    Private Shared Function Localiza_Item(Lista As ItemCollection, Nome As String) As JaltaRioMenu_Principal_Item
        For Each Objeto In Lista
            Dim Item = TryCast(Objeto, JaltaRioMenu_Principal_Item)
            If Item Is Nothing Then Continue For
            If String.Equals(Item.Name, Nome, StringComparison.OrdinalIgnoreCase) Then Return Item
            Dim Achado = Localiza_Item(Item.Items, Nome)
            If Achado IsNot Nothing Then Return Achado
        Next
        Return Nothing
    End Function

#End Region

#Region "State shown by the main window"

    ''' <summary>True while the user switch is on screen.</summary>
    Public Property Exibindo_Troca_Usuario As Boolean
        Get
            Return CBool(GetValue(Exibindo_Troca_UsuarioProperty))
        End Get
        Set(value As Boolean)
            SetValue(Exibindo_Troca_UsuarioProperty, value)
        End Set
    End Property

    ''' <summary>True while the information panel of the main window is open.</summary>
    Public Property Exibindo_Informacoes As Boolean
        Get
            Return CBool(GetValue(Exibindo_InformacoesProperty))
        End Get
        Set(value As Boolean)
            SetValue(Exibindo_InformacoesProperty, value)
        End Set
    End Property

    ''' <summary>What the work area shows while no screen is docked.</summary>
    Public Property Conteudo_Inicial As Object
        Get
            Return GetValue(Conteudo_InicialProperty)
        End Get
        Set(value As Object)
            SetValue(Conteudo_InicialProperty, value)
        End Set
    End Property

    Private Shared Sub Conteudo_Inicial_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Menu = DirectCast(d, JaltaRioMenu_Principal)
        If Menu._Telas_Acopladas.Count = 0 Then Menu.Mostrar_Na_Area(Nothing)
    End Sub

    ''' <summary>The border around the work area where docked screens are shown.</summary>
    Public ReadOnly Property Conteudo_Area_Trabalho As Border
        Get
            If _Area_Trabalho Is Nothing Then
                ApplyTemplate()
                _Area_Trabalho = TryCast(Template.FindName("PART_Area_Trabalho", Me), Border)
            End If
            Return _Area_Trabalho
        End Get
    End Property

    ''' <summary>The screen now shown in the work area, if any.</summary>
    Public ReadOnly Property Tela_Atual As JaltaRioTela_Acoplavel
        Get
            Return If(_Telas_Acopladas.Count > 0, _Telas_Acopladas(_Telas_Acopladas.Count - 1), Nothing)
        End Get
    End Property

#End Region

#Region "Docking"

    ''' <summary>Shows the screen in the work area (taking it out of its window when undocked).</summary>
    Public Sub Acoplar(Tela As JaltaRioTela_Acoplavel)
        If Tela.Menu_Pai Is Nothing Then Tela.Menu_Pai = Me
        If Tela._Janela_Host IsNot Nothing Then Tela._Janela_Host.Fechar_Tela()

        Dim Anterior = Tela_Atual
        _Telas_Acopladas.Remove(Tela)
        _Telas_Acopladas.Add(Tela)
        Tela.Acoplado = True
        Registrar_Miniatura(Tela)
        Mostrar_Na_Area(Tela)
        If Anterior IsNot Nothing AndAlso Anterior IsNot Tela Then Anterior.Notificar_Desativou()
        Tela.Notificar_Acoplou()
        Tela.Notificar_Ativou()
    End Sub

    ''' <summary>
    ''' Shows the screen in its own window. Modal (the default) returns only when the window closes, so the caller
    ''' can read what the screen did; otherwise the call returns at once.
    ''' </summary>
    Public Sub Desacoplar(Tela As JaltaRioTela_Acoplavel, Optional Modal As Boolean = True)
        If Tela.Menu_Pai Is Nothing Then Tela.Menu_Pai = Me
        If Tela.Acoplado Then Tirar_Da_Area(Tela)
        Registrar_Miniatura(Tela)
        Mostrar_Desacoplada(Me, Tela, Modal)
    End Sub

    Friend Shared Sub Mostrar_Desacoplada(Menu As JaltaRioMenu_Principal, Tela As JaltaRioTela_Acoplavel, Modal As Boolean)
        If Tela._Janela_Host IsNot Nothing Then
            Tela._Janela_Host.Activate()
            Return
        End If
        Tela.Acoplado = False
        Dim Janela As New JaltaRioJanela_Host(Tela)
        Dim Dona As Window = If(Menu IsNot Nothing, Window.GetWindow(Menu), Nothing)
        If Dona Is Nothing AndAlso Application.Current IsNot Nothing Then Dona = Application.Current.MainWindow
        If Dona IsNot Nothing AndAlso Dona IsNot Janela AndAlso Dona.IsLoaded Then Janela.Owner = Dona
        Tela.Notificar_Desacoplou()
        If Modal Then
            Janela.ShowDialog()
        Else
            Janela.Show()
        End If
    End Sub

    ''' <summary>Brings an open screen back: into the work area when docked, its window to the front when not.</summary>
    Public Sub Exibir(Tela As JaltaRioTela_Acoplavel)
        If Tela._Janela_Host IsNot Nothing Then
            Tela._Janela_Host.Activate()
        Else
            Acoplar(Tela)
        End If
    End Sub

    ''' <summary>Takes a closing screen out of the menu: work area, thumbnails; the previous screen comes back.</summary>
    Friend Sub Remover_Tela(Tela As JaltaRioTela_Acoplavel)
        If _Telas_Acopladas.Contains(Tela) Then Tirar_Da_Area(Tela)
        For Each Item In Todos_Itens(Items)
            Item.Remover_Miniatura(Tela)
        Next
        If Tela.Item_Anterior IsNot Nothing Then Item_Anterior = Tela.Item_Anterior
        Dim Atual = Tela_Atual
        If Atual IsNot Nothing Then Atual.Notificar_Ativou()
    End Sub

    Private Sub Tirar_Da_Area(Tela As JaltaRioTela_Acoplavel)
        Dim Era_Atual = Tela Is Tela_Atual
        _Telas_Acopladas.Remove(Tela)
        Tela.Acoplado = False
        If Era_Atual Then Mostrar_Na_Area(Tela_Atual)
    End Sub

    Private Sub Mostrar_Na_Area(Tela As JaltaRioTela_Acoplavel)
        Dim Area = Conteudo_Area_Trabalho
        If Area Is Nothing Then Return
        If Tela IsNot Nothing Then
            Area.Child = Tela
        Else
            Dim Inicial = TryCast(Conteudo_Inicial, UIElement)
            Area.Child = If(Inicial, If(Conteudo_Inicial IsNot Nothing, New ContentPresenter With {.Content = Conteudo_Inicial}, Nothing))
        End If
    End Sub

    Private Sub Registrar_Miniatura(Tela As JaltaRioTela_Acoplavel)
        If Tela.Ignorar_Miniatura Then Return
        Dim Item = If(Tela.Item_Anterior, Item_Anterior)
        If Item IsNot Nothing Then Item.Adicionar_Miniatura(Tela)
    End Sub

    Private Shared Iterator Function Todos_Itens(Lista As ItemCollection) As IEnumerable(Of JaltaRioMenu_Principal_Item)
        For Each Objeto In Lista
            Dim Item = TryCast(Objeto, JaltaRioMenu_Principal_Item)
            If Item Is Nothing Then Continue For
            Yield Item
            For Each Filho In Todos_Itens(Item.Items)
                Yield Filho
            Next
        Next
    End Function

#End Region

End Class
