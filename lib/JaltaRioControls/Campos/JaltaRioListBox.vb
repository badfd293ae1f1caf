Imports System.Windows.Threading

''' <summary>Lista das telas; Seta_Foco_Item leva o foco a um item (ou, sem itens, a outro controle).</summary>
Public Class JaltaRioListBox
    Inherits ListBox
    Implements IJaltaRioControleBasico, IControle_Text_Align

    ''' <summary>Os itens da lista ficam em JaltaRioListBoxItem, que as telas procuram ao redor de um botão clicado.</summary>
    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New JaltaRioListBoxItem
    End Function

    ''' <summary>Seleciona o item da posição e põe o foco nele.</summary>
    Public Sub Seta_Foco_Item(Indice As Integer)
        Seta_Foco_Item(Nothing, Indice)
    End Sub

    ''' <summary>Seleciona o item da posição e põe o foco nele; sem esse item, o foco vai para Alternativo.</summary>
    Public Sub Seta_Foco_Item(Alternativo As UIElement, Indice As Integer)
        If Indice < 0 OrElse Indice >= Items.Count Then
            If Alternativo IsNot Nothing Then Alternativo.Focus()
            Return
        End If
        SelectedIndex = Indice
        ScrollIntoView(Items(Indice))
        Dim Item As ListBoxItem = TryCast(ItemContainerGenerator.ContainerFromIndex(Indice), ListBoxItem)
        If Item IsNot Nothing Then
            Item.Focus()
        Else
            Dispatcher.BeginInvoke(DispatcherPriority.Loaded, New Action(Sub()
                                                                                Dim Gerado As ListBoxItem = TryCast(ItemContainerGenerator.ContainerFromIndex(Indice), ListBoxItem)
                                                                                If Gerado IsNot Nothing Then Gerado.Focus() Else Focus()
                                                                            End Sub))
        End If
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly CampoValorProperty As DependencyProperty = DependencyProperty.Register("CampoValor", GetType(String), GetType(JaltaRioListBox))
    Public Property CampoValor As String
        Get
            Return CType(GetValue(CampoValorProperty), String)
        End Get
        Set(value As String)
            SetValue(CampoValorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExibirBarraInferiorProperty As DependencyProperty = DependencyProperty.Register("ExibirBarraInferior", GetType(Boolean), GetType(JaltaRioListBox))
    Public Property ExibirBarraInferior As Boolean
        Get
            Return CType(GetValue(ExibirBarraInferiorProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ExibirBarraInferiorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExibirDestaqueFocoProperty As DependencyProperty = DependencyProperty.Register("ExibirDestaqueFoco", GetType(Boolean), GetType(JaltaRioListBox))
    Public Property ExibirDestaqueFoco As Boolean
        Get
            Return CType(GetValue(ExibirDestaqueFocoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ExibirDestaqueFocoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_TabelaProperty As DependencyProperty = DependencyProperty.Register("Nome_Tabela", GetType(String), GetType(JaltaRioListBox))
    Public Property Nome_Tabela As String
        Get
            Return CType(GetValue(Nome_TabelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AllowDragDropProperty As DependencyProperty = DependencyProperty.Register("AllowDragDrop", GetType(Boolean), GetType(JaltaRioListBox))
    Public Property AllowDragDrop As Boolean
        Get
            Return CType(GetValue(AllowDragDropProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AllowDragDropProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Delimitador_Linhas_VisivelProperty As DependencyProperty = DependencyProperty.Register("Delimitador_Linhas_Visivel", GetType(Boolean), GetType(JaltaRioListBox))
    Public Property Delimitador_Linhas_Visivel As Boolean
        Get
            Return CType(GetValue(Delimitador_Linhas_VisivelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Delimitador_Linhas_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Detalhar_ConcatenacaoProperty As DependencyProperty = DependencyProperty.Register("Detalhar_Concatenacao", GetType(Boolean), GetType(JaltaRioListBox))
    Public Property Detalhar_Concatenacao As Boolean
        Get
            Return CType(GetValue(Detalhar_ConcatenacaoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Detalhar_ConcatenacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Delimitador_Item_ConcatenadoProperty As DependencyProperty = DependencyProperty.Register("Delimitador_Item_Concatenado", GetType(String), GetType(JaltaRioListBox))
    Public Property Delimitador_Item_Concatenado As String
        Get
            Return CType(GetValue(Delimitador_Item_ConcatenadoProperty), String)
        End Get
        Set(value As String)
            SetValue(Delimitador_Item_ConcatenadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Format_Item_ConcatenadoProperty As DependencyProperty = DependencyProperty.Register("Format_Item_Concatenado", GetType(Object), GetType(JaltaRioListBox))
    Public Property Format_Item_Concatenado As Object
        Get
            Return GetValue(Format_Item_ConcatenadoProperty)
        End Get
        Set(value As Object)
            SetValue(Format_Item_ConcatenadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Independentes_LarguraProperty As DependencyProperty = DependencyProperty.Register("Independentes_Largura", GetType(String), GetType(JaltaRioListBox))
    Public Property Independentes_Largura As String
        Get
            Return CType(GetValue(Independentes_LarguraProperty), String)
        End Get
        Set(value As String)
            SetValue(Independentes_LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Key_Item_ConcatenadoProperty As DependencyProperty = DependencyProperty.Register("Key_Item_Concatenado", GetType(String), GetType(JaltaRioListBox))
    Public Property Key_Item_Concatenado As String
        Get
            Return CType(GetValue(Key_Item_ConcatenadoProperty), String)
        End Get
        Set(value As String)
            SetValue(Key_Item_ConcatenadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Colunas_TabelasProperty As DependencyProperty = DependencyProperty.Register("Colunas_Tabelas", GetType(Integer), GetType(JaltaRioListBox))
    Public Property Colunas_Tabelas As Integer
        Get
            Return CType(GetValue(Colunas_TabelasProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Colunas_TabelasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItensSourceProperty As DependencyProperty = DependencyProperty.Register("ItensSource", GetType(Object), GetType(JaltaRioListBox), New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, JaltaRioListBox).ItemsSource = TryCast(e.NewValue, System.Collections.IEnumerable)))
    Public Property ItensSource As Object
        Get
            Return GetValue(ItensSourceProperty)
        End Get
        Set(value As Object)
            SetValue(ItensSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BorderProgressBarProperty As DependencyProperty = DependencyProperty.Register("BorderProgressBar", GetType(String), GetType(JaltaRioListBox))
    Public Property BorderProgressBar As String
        Get
            Return CType(GetValue(BorderProgressBarProperty), String)
        End Get
        Set(value As String)
            SetValue(BorderProgressBarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ProgressBarColorProperty As DependencyProperty = DependencyProperty.Register("ProgressBarColor", GetType(String), GetType(JaltaRioListBox))
    Public Property ProgressBarColor As String
        Get
            Return CType(GetValue(ProgressBarColorProperty), String)
        End Get
        Set(value As String)
            SetValue(ProgressBarColorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_ContadorProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Contador", GetType(Boolean), GetType(JaltaRioListBox))
    Public Property Mostrar_Contador As Boolean
        Get
            Return CType(GetValue(Mostrar_ContadorProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_ContadorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Classe_DadosProperty As DependencyProperty = DependencyProperty.Register("Classe_Dados", GetType(Object), GetType(JaltaRioListBox))
    Public Property Classe_Dados As Object
        Get
            Return GetValue(Classe_DadosProperty)
        End Get
        Set(value As Object)
            SetValue(Classe_DadosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DisplayMemberBindingProperty As DependencyProperty = DependencyProperty.Register("DisplayMemberBinding", GetType(Object), GetType(JaltaRioListBox))
    Public Property DisplayMemberBinding As Object
        Get
            Return GetValue(DisplayMemberBindingProperty)
        End Get
        Set(value As Object)
            SetValue(DisplayMemberBindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Header_RodapeProperty As DependencyProperty = DependencyProperty.Register("Header_Rodape", GetType(String), GetType(JaltaRioListBox))
    Public Property Header_Rodape As String
        Get
            Return CType(GetValue(Header_RodapeProperty), String)
        End Get
        Set(value As String)
            SetValue(Header_RodapeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Rodape_Listbox_TextProperty As DependencyProperty = DependencyProperty.Register("Rodape_Listbox_Text", GetType(Object), GetType(JaltaRioListBox))
    Public Property Rodape_Listbox_Text As Object
        Get
            Return GetValue(Rodape_Listbox_TextProperty)
        End Get
        Set(value As Object)
            SetValue(Rodape_Listbox_TextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_ListboxProperty As DependencyProperty = DependencyProperty.Register("Titulo_Listbox", GetType(String), GetType(JaltaRioListBox))
    Public Property Titulo_Listbox As String
        Get
            Return CType(GetValue(Titulo_ListboxProperty), String)
        End Get
        Set(value As String)
            SetValue(Titulo_ListboxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ForcarAutoToolTipProperty As DependencyProperty = DependencyProperty.Register("ForcarAutoToolTip", GetType(Boolean), GetType(JaltaRioListBox))
    Public Property ForcarAutoToolTip As Boolean
        Get
            Return CType(GetValue(ForcarAutoToolTipProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ForcarAutoToolTipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabNavigationProperty As DependencyProperty = DependencyProperty.Register("TabNavigation", GetType(Object), GetType(JaltaRioListBox))
    Public Property TabNavigation As Object
        Get
            Return GetValue(TabNavigationProperty)
        End Get
        Set(value As Object)
            SetValue(TabNavigationProperty, value)
        End Set
    End Property
    #End Region

End Class
