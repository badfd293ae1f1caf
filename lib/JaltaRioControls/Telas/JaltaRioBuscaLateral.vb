''' <summary>
''' Side list of the records a search found. Before it moves to another record it raises Preparando_Para_Mover
''' (Cancelar_Mover keeps the current one, e.g. when there are unsaved changes); moving past the last or the
''' first record raises Atingiu_Limite_Avancando / Atingiu_Limite_Voltando so the screen can fetch more.
''' </summary>
Public Class JaltaRioBuscaLateral
    Inherits ListBox

    Public Event Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs)
    Public Event Atingiu_Limite_Avancando()
    Public Event Atingiu_Limite_Voltando()

    Private _Revertendo As Boolean
    Private _Sem_Eventos As Boolean

    Public Sub New()
        SelectionMode = SelectionMode.Single
    End Sub

    ''' <summary>Leaves no record selected (Sem_Eventos: without asking Preparando_Para_Mover).</summary>
    Public Sub Limpar(Optional Sem_Eventos As Boolean = False)
        _Sem_Eventos = Sem_Eventos
        Try
            SelectedIndex = -1
        Finally
            _Sem_Eventos = False
        End Try
    End Sub

    ''' <summary>After the list is searched again, selects the record with the given Ordem.</summary>
    Public Sub Recarrega_Pesquisa(Ordem As Object)
        For Each Item In Items
            Dim Propriedade = Item.GetType().GetProperty(If(String.IsNullOrEmpty(SelectedValuePath), "Ordem", SelectedValuePath))
            If Propriedade IsNot Nothing AndAlso Equals(Propriedade.GetValue(Item), Ordem) Then
                _Sem_Eventos = True
                Try
                    SelectedItem = Item
                Finally
                    _Sem_Eventos = False
                End Try
                ScrollIntoView(Item)
                Return
            End If
        Next
    End Sub

    ''' <summary>Asks the screen for more results (as moving past the last record does).</summary>
    Public Sub Aumenta_Resultado_Pesquisa()
        RaiseEvent Atingiu_Limite_Avancando()
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        If Not _Revertendo AndAlso Not _Sem_Eventos AndAlso e.RemovedItems.Count > 0 Then
            Dim Anterior = e.RemovedItems(0)
            Dim Args As New Preparando_Para_MoverEventArgs(Items.IndexOf(Anterior))
            RaiseEvent Preparando_Para_Mover(Me, Args)
            If Args.Cancelar_Mover Then
                _Revertendo = True
                Try
                    SelectedItem = Anterior
                Finally
                    _Revertendo = False
                End Try
                Return
            End If
        End If
        If _Revertendo Then Return
        MyBase.OnSelectionChanged(e)
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
        If e.Key = Key.Down AndAlso Items.Count > 0 AndAlso SelectedIndex = Items.Count - 1 Then
            RaiseEvent Atingiu_Limite_Avancando()
        ElseIf e.Key = Key.Up AndAlso Items.Count > 0 AndAlso SelectedIndex = 0 Then
            RaiseEvent Atingiu_Limite_Voltando()
        End If
        MyBase.OnPreviewKeyDown(e)
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' Source and Propriedade_Exibir are other names of ItemsSource and DisplayMemberPath.
        If e.Property Is SourceProperty Then
            ItemsSource = TryCast(e.NewValue, IEnumerable)
        ElseIf e.Property Is Propriedade_ExibirProperty Then
            DisplayMemberPath = CStr(e.NewValue)
        ElseIf e.Property Is TabNavigationProperty Then
            KeyboardNavigation.SetTabNavigation(Me, TabNavigation)
        End If
    End Sub

    Public Shared ReadOnly Criterios_PesquisaProperty As DependencyProperty = DependencyProperty.Register("Criterios_Pesquisa", GetType(String), GetType(JaltaRioBuscaLateral))
    Public Property Criterios_Pesquisa As String
        Get
            Return CStr(GetValue(Criterios_PesquisaProperty))
        End Get
        Set(value As String)
            SetValue(Criterios_PesquisaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Propriedade_ExibirProperty As DependencyProperty = DependencyProperty.Register("Propriedade_Exibir", GetType(String), GetType(JaltaRioBuscaLateral))
    Public Property Propriedade_Exibir As String
        Get
            Return CStr(GetValue(Propriedade_ExibirProperty))
        End Get
        Set(value As String)
            SetValue(Propriedade_ExibirProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SourceProperty As DependencyProperty = DependencyProperty.Register("Source", GetType(Object), GetType(JaltaRioBuscaLateral))
    Public Property Source As Object
        Get
            Return GetValue(SourceProperty)
        End Get
        Set(value As Object)
            SetValue(SourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_DestinoProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Destino", GetType(Double), GetType(JaltaRioBuscaLateral), New PropertyMetadata(0.0))
    Public Property Tamanho_Destino As Double
        Get
            Return CDbl(GetValue(Tamanho_DestinoProperty))
        End Get
        Set(value As Double)
            SetValue(Tamanho_DestinoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Modo_Mensagem_Sem_ItensProperty As DependencyProperty = DependencyProperty.Register("Modo_Mensagem_Sem_Itens", GetType(String), GetType(JaltaRioBuscaLateral))
    Public Property Modo_Mensagem_Sem_Itens As String
        Get
            Return CStr(GetValue(Modo_Mensagem_Sem_ItensProperty))
        End Get
        Set(value As String)
            SetValue(Modo_Mensagem_Sem_ItensProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Modo_Mensagem_Sem_PesquisarProperty As DependencyProperty = DependencyProperty.Register("Modo_Mensagem_Sem_Pesquisar", GetType(String), GetType(JaltaRioBuscaLateral))
    Public Property Modo_Mensagem_Sem_Pesquisar As String
        Get
            Return CStr(GetValue(Modo_Mensagem_Sem_PesquisarProperty))
        End Get
        Set(value As String)
            SetValue(Modo_Mensagem_Sem_PesquisarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BordaArrendondadaAlturaMinimaProperty As DependencyProperty = DependencyProperty.Register("BordaArrendondadaAlturaMinima", GetType(Double), GetType(JaltaRioBuscaLateral), New PropertyMetadata(0.0))
    Public Property BordaArrendondadaAlturaMinima As Double
        Get
            Return CDbl(GetValue(BordaArrendondadaAlturaMinimaProperty))
        End Get
        Set(value As Double)
            SetValue(BordaArrendondadaAlturaMinimaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CorDireitaProperty As DependencyProperty = DependencyProperty.Register("CorDireita", GetType(Brush), GetType(JaltaRioBuscaLateral))
    Public Property CorDireita As Brush
        Get
            Return CType(GetValue(CorDireitaProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(CorDireitaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CorBordaProperty As DependencyProperty = DependencyProperty.Register("CorBorda", GetType(Brush), GetType(JaltaRioBuscaLateral))
    Public Property CorBorda As Brush
        Get
            Return CType(GetValue(CorBordaProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(CorBordaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SombraUsarCorDoBorderProperty As DependencyProperty = DependencyProperty.Register("SombraUsarCorDoBorder", GetType(Boolean), GetType(JaltaRioBuscaLateral), New PropertyMetadata(True))
    Public Property SombraUsarCorDoBorder As Boolean
        Get
            Return CBool(GetValue(SombraUsarCorDoBorderProperty))
        End Get
        Set(value As Boolean)
            SetValue(SombraUsarCorDoBorderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SombraCorProperty As DependencyProperty = DependencyProperty.Register("SombraCor", GetType(Color), GetType(JaltaRioBuscaLateral))
    Public Property SombraCor As Color
        Get
            Return CType(GetValue(SombraCorProperty), Color)
        End Get
        Set(value As Color)
            SetValue(SombraCorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_DetalhesProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Detalhes", GetType(Boolean), GetType(JaltaRioBuscaLateral), New PropertyMetadata(True))
    Public Property Mostrar_Detalhes As Boolean
        Get
            Return CBool(GetValue(Mostrar_DetalhesProperty))
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_DetalhesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_Add_GroupProperty As DependencyProperty = DependencyProperty.Register("Mostra_Add_Group", GetType(Boolean), GetType(JaltaRioBuscaLateral), New PropertyMetadata(True))
    Public Property Mostra_Add_Group As Boolean
        Get
            Return CBool(GetValue(Mostra_Add_GroupProperty))
        End Get
        Set(value As Boolean)
            SetValue(Mostra_Add_GroupProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostra_ControlesProperty As DependencyProperty = DependencyProperty.Register("Mostra_Controles", GetType(Boolean), GetType(JaltaRioBuscaLateral), New PropertyMetadata(True))
    Public Property Mostra_Controles As Boolean
        Get
            Return CBool(GetValue(Mostra_ControlesProperty))
        End Get
        Set(value As Boolean)
            SetValue(Mostra_ControlesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Panel_TelaProperty As DependencyProperty = DependencyProperty.Register("Panel_Tela", GetType(Object), GetType(JaltaRioBuscaLateral))
    Public Property Panel_Tela As Object
        Get
            Return GetValue(Panel_TelaProperty)
        End Get
        Set(value As Object)
            SetValue(Panel_TelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BuscasGerenciamentoRapidoProperty As DependencyProperty = DependencyProperty.Register("BuscasGerenciamentoRapido", GetType(Object), GetType(JaltaRioBuscaLateral))
    Public Property BuscasGerenciamentoRapido As Object
        Get
            Return GetValue(BuscasGerenciamentoRapidoProperty)
        End Get
        Set(value As Object)
            SetValue(BuscasGerenciamentoRapidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabNavigationProperty As DependencyProperty = DependencyProperty.Register("TabNavigation", GetType(KeyboardNavigationMode), GetType(JaltaRioBuscaLateral), New PropertyMetadata(KeyboardNavigationMode.Continue))
    Public Property TabNavigation As KeyboardNavigationMode
        Get
            Return CType(GetValue(TabNavigationProperty), KeyboardNavigationMode)
        End Get
        Set(value As KeyboardNavigationMode)
            SetValue(TabNavigationProperty, value)
        End Set
    End Property

End Class
