Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Markup

''' <summary>
''' What every column of the grids has in common: the header and widths in their several spellings, the member that sorts,
''' filters and exports the column, and the cell it shows (a text by default, or the row through a template).
''' </summary>
<RuntimeNameProperty("Name")>
Public Class JaltaRioDataGridColumn
    Inherits DataGridBoundColumn

    Private Shared ReadOnly Cultura As New CultureInfo("pt-BR")

    Public Sub New()
        MyBase.New()
    End Sub

    Public Shared ReadOnly NameProperty As DependencyProperty = DependencyProperty.Register("Name", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Name As String
        Get
            Return CType(GetValue(NameProperty), String)
        End Get
        Set(value As String)
            SetValue(NameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TagProperty As DependencyProperty = DependencyProperty.Register("Tag", GetType(Object), GetType(JaltaRioDataGridColumn))

    Public Property Tag As Object
        Get
            Return GetValue(TagProperty)
        End Get
        Set(value As Object)
            SetValue(TagProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Cabecalho", GetType(Object), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Cabecalho As Object
        Get
            Return GetValue(CabecalhoProperty)
        End Get
        Set(value As Object)
            SetValue(CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CabecalhoTemplateProperty As DependencyProperty = DependencyProperty.Register("CabecalhoTemplate", GetType(DataTemplate), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property CabecalhoTemplate As DataTemplate
        Get
            Return CType(GetValue(CabecalhoTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(CabecalhoTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TituloProperty As DependencyProperty = DependencyProperty.Register("Titulo", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Titulo As String
        Get
            Return CType(GetValue(TituloProperty), String)
        End Get
        Set(value As String)
            SetValue(TituloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_ExibicaoProperty As DependencyProperty = DependencyProperty.Register("Nome_Exibicao", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Nome_Exibicao As String
        Get
            Return CType(GetValue(Nome_ExibicaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Nome_ExibicaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tooltip_TextoProperty As DependencyProperty = DependencyProperty.Register("Tooltip_Texto", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Tooltip_Texto As String
        Get
            Return CType(GetValue(Tooltip_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Tooltip_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Descricao_Suspensa_ColunaProperty As DependencyProperty = DependencyProperty.Register("Descricao_Suspensa_Coluna", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Descricao_Suspensa_Coluna As String
        Get
            Return CType(GetValue(Descricao_Suspensa_ColunaProperty), String)
        End Get
        Set(value As String)
            SetValue(Descricao_Suspensa_ColunaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderHorizontalAlignmentProperty As DependencyProperty = DependencyProperty.Register("HeaderHorizontalAlignment", GetType(HorizontalAlignment), GetType(JaltaRioDataGridColumn), New PropertyMetadata(HorizontalAlignment.Stretch, AddressOf Propriedade_Alterada))

    Public Property HeaderHorizontalAlignment As HorizontalAlignment
        Get
            Return CType(GetValue(HeaderHorizontalAlignmentProperty), HorizontalAlignment)
        End Get
        Set(value As HorizontalAlignment)
            SetValue(HeaderHorizontalAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColumnWidthProperty As DependencyProperty = DependencyProperty.Register("ColumnWidth", GetType(DataGridLength), GetType(JaltaRioDataGridColumn), New PropertyMetadata(DataGridLength.Auto, AddressOf Propriedade_Alterada))

    Public Property ColumnWidth As DataGridLength
        Get
            Return CType(GetValue(ColumnWidthProperty), DataGridLength)
        End Get
        Set(value As DataGridLength)
            SetValue(ColumnWidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LarguraProperty As DependencyProperty = DependencyProperty.Register("Largura", GetType(DataGridLength), GetType(JaltaRioDataGridColumn), New PropertyMetadata(DataGridLength.Auto, AddressOf Propriedade_Alterada))

    Public Property Largura As DataGridLength
        Get
            Return CType(GetValue(LarguraProperty), DataGridLength)
        End Get
        Set(value As DataGridLength)
            SetValue(LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TamanhoProperty As DependencyProperty = DependencyProperty.Register("Tamanho", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Tamanho As String
        Get
            Return CType(GetValue(TamanhoProperty), String)
        End Get
        Set(value As String)
            SetValue(TamanhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Min_WidthProperty As DependencyProperty = DependencyProperty.Register("Min_Width", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(0R, AddressOf Propriedade_Alterada))

    Public Property Min_Width As Double
        Get
            Return CType(GetValue(Min_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Min_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_MinimoProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Minimo", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(0R, AddressOf Propriedade_Alterada))

    Public Property Tamanho_Minimo As Double
        Get
            Return CType(GetValue(Tamanho_MinimoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Tamanho_MinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Minimum_WidthProperty As DependencyProperty = DependencyProperty.Register("Minimum_Width", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(0R, AddressOf Propriedade_Alterada))

    Public Property Minimum_Width As Double
        Get
            Return CType(GetValue(Minimum_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Minimum_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Width_MinProperty As DependencyProperty = DependencyProperty.Register("Width_Min", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(0R, AddressOf Propriedade_Alterada))

    Public Property Width_Min As Double
        Get
            Return CType(GetValue(Width_MinProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Width_MinProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_Minima_LarguraProperty As DependencyProperty = DependencyProperty.Register("Coluna_Minima_Largura", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(0R, AddressOf Propriedade_Alterada))

    Public Property Coluna_Minima_Largura As Double
        Get
            Return CType(GetValue(Coluna_Minima_LarguraProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Coluna_Minima_LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Width_MaxProperty As DependencyProperty = DependencyProperty.Register("Width_Max", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Double.PositiveInfinity, AddressOf Propriedade_Alterada))

    Public Property Width_Max As Double
        Get
            Return CType(GetValue(Width_MaxProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Width_MaxProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_Maxima_LarguraProperty As DependencyProperty = DependencyProperty.Register("Coluna_Maxima_Largura", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Double.PositiveInfinity, AddressOf Propriedade_Alterada))

    Public Property Coluna_Maxima_Largura As Double
        Get
            Return CType(GetValue(Coluna_Maxima_LarguraProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Coluna_Maxima_LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Verificar_Largura_CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Verificar_Largura_Cabecalho", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(0R, AddressOf Propriedade_Alterada))

    Public Property Verificar_Largura_Cabecalho As Double
        Get
            Return CType(GetValue(Verificar_Largura_CabecalhoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Verificar_Largura_CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VisivelProperty As DependencyProperty = DependencyProperty.Register("Visivel", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Visivel As Boolean
        Get
            Return CType(GetValue(VisivelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Visivel_PadraoProperty As DependencyProperty = DependencyProperty.Register("Visivel_Padrao", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Visivel_Padrao As Boolean
        Get
            Return CType(GetValue(Visivel_PadraoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Visivel_PadraoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsVisibleProperty As DependencyProperty = DependencyProperty.Register("IsVisible", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property IsVisible As Boolean
        Get
            Return CType(GetValue(IsVisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsVisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Ocultar_ColunaProperty As DependencyProperty = DependencyProperty.Register("Ocultar_Coluna", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Ocultar_Coluna As String
        Get
            Return CType(GetValue(Ocultar_ColunaProperty), String)
        End Get
        Set(value As String)
            SetValue(Ocultar_ColunaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_Bloqueada_Para_OcultacaoProperty As DependencyProperty = DependencyProperty.Register("Coluna_Bloqueada_Para_Ocultacao", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property Coluna_Bloqueada_Para_Ocultacao As Boolean
        Get
            Return CType(GetValue(Coluna_Bloqueada_Para_OcultacaoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Coluna_Bloqueada_Para_OcultacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_BloqueadaProperty As DependencyProperty = DependencyProperty.Register("Coluna_Bloqueada", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property Coluna_Bloqueada As Boolean
        Get
            Return CType(GetValue(Coluna_BloqueadaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Coluna_BloqueadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDataGrid_Coluna_VisivelProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDataGrid_Coluna_Visivel", GetType(Object), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property JaltaRioDataGrid_Coluna_Visivel As Object
        Get
            Return GetValue(JaltaRioDataGrid_Coluna_VisivelProperty)
        End Get
        Set(value As Object)
            SetValue(JaltaRioDataGrid_Coluna_VisivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDataGrid_Coluna_FixaProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDataGrid_Coluna_Fixa", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property JaltaRioDataGrid_Coluna_Fixa As Boolean
        Get
            Return CType(GetValue(JaltaRioDataGrid_Coluna_FixaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(JaltaRioDataGrid_Coluna_FixaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDataGrid_Coluna_IdProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDataGrid_Coluna_Id", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property JaltaRioDataGrid_Coluna_Id As String
        Get
            Return CType(GetValue(JaltaRioDataGrid_Coluna_IdProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioDataGrid_Coluna_IdProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDataGrid_Coluna_ImportanciaProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDataGrid_Coluna_Importancia", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property JaltaRioDataGrid_Coluna_Importancia As String
        Get
            Return CType(GetValue(JaltaRioDataGrid_Coluna_ImportanciaProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioDataGrid_Coluna_ImportanciaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDataGrid_Coluna_TextoFiltroProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDataGrid_Coluna_TextoFiltro", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property JaltaRioDataGrid_Coluna_TextoFiltro As String
        Get
            Return CType(GetValue(JaltaRioDataGrid_Coluna_TextoFiltroProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioDataGrid_Coluna_TextoFiltroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDataGrid_Coluna_ContemNullProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDataGrid_Coluna_ContemNull", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property JaltaRioDataGrid_Coluna_ContemNull As Boolean
        Get
            Return CType(GetValue(JaltaRioDataGrid_Coluna_ContemNullProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(JaltaRioDataGrid_Coluna_ContemNullProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Target_PropertyProperty As DependencyProperty = DependencyProperty.Register("Target_Property", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Target_Property As String
        Get
            Return CType(GetValue(Target_PropertyProperty), String)
        End Get
        Set(value As String)
            SetValue(Target_PropertyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Sort_PropertyProperty As DependencyProperty = DependencyProperty.Register("Sort_Property", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Sort_Property As String
        Get
            Return CType(GetValue(Sort_PropertyProperty), String)
        End Get
        Set(value As String)
            SetValue(Sort_PropertyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FieldProperty As DependencyProperty = DependencyProperty.Register("Field", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Field As String
        Get
            Return CType(GetValue(FieldProperty), String)
        End Get
        Set(value As String)
            SetValue(FieldProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_OrdemProperty As DependencyProperty = DependencyProperty.Register("Coluna_Ordem", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Coluna_Ordem As String
        Get
            Return CType(GetValue(Coluna_OrdemProperty), String)
        End Get
        Set(value As String)
            SetValue(Coluna_OrdemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColumnNameProperty As DependencyProperty = DependencyProperty.Register("ColumnName", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property ColumnName As String
        Get
            Return CType(GetValue(ColumnNameProperty), String)
        End Get
        Set(value As String)
            SetValue(ColumnNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValorPathProperty As DependencyProperty = DependencyProperty.Register("ValorPath", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property ValorPath As String
        Get
            Return CType(GetValue(ValorPathProperty), String)
        End Get
        Set(value As String)
            SetValue(ValorPathProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CanUserSortAsManyTimesAsUserWantProperty As DependencyProperty = DependencyProperty.Register("CanUserSortAsManyTimesAsUserWant", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property CanUserSortAsManyTimesAsUserWant As Boolean
        Get
            Return CType(GetValue(CanUserSortAsManyTimesAsUserWantProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(CanUserSortAsManyTimesAsUserWantProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CanUserDesagruparProperty As DependencyProperty = DependencyProperty.Register("CanUserDesagrupar", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True))

    Public Property CanUserDesagrupar As Boolean
        Get
            Return CType(GetValue(CanUserDesagruparProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(CanUserDesagruparProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SortableProperty As DependencyProperty = DependencyProperty.Register("Sortable", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Sortable As Boolean
        Get
            Return CType(GetValue(SortableProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SortableProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MovableProperty As DependencyProperty = DependencyProperty.Register("Movable", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Movable As Boolean
        Get
            Return CType(GetValue(MovableProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MovableProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CanUserReorderColumnProperty As DependencyProperty = DependencyProperty.Register("CanUserReorderColumn", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property CanUserReorderColumn As Boolean
        Get
            Return CType(GetValue(CanUserReorderColumnProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(CanUserReorderColumnProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ResizableProperty As DependencyProperty = DependencyProperty.Register("Resizable", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Resizable As Boolean
        Get
            Return CType(GetValue(ResizableProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ResizableProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AutoSortModeProperty As DependencyProperty = DependencyProperty.Register("AutoSortMode", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property AutoSortMode As String
        Get
            Return CType(GetValue(AutoSortModeProperty), String)
        End Get
        Set(value As String)
            SetValue(AutoSortModeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoOrdenacao_CrescenteProperty As DependencyProperty = DependencyProperty.Register("TextoOrdenacao_Crescente", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property TextoOrdenacao_Crescente As String
        Get
            Return CType(GetValue(TextoOrdenacao_CrescenteProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoOrdenacao_CrescenteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextoOrdenacao_DecrescenteProperty As DependencyProperty = DependencyProperty.Register("TextoOrdenacao_Decrescente", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property TextoOrdenacao_Decrescente As String
        Get
            Return CType(GetValue(TextoOrdenacao_DecrescenteProperty), String)
        End Get
        Set(value As String)
            SetValue(TextoOrdenacao_DecrescenteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Template_NomeProperty As DependencyProperty = DependencyProperty.Register("Template_Nome", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Template_Nome As String
        Get
            Return CType(GetValue(Template_NomeProperty), String)
        End Get
        Set(value As String)
            SetValue(Template_NomeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Template_CodigoProperty As DependencyProperty = DependencyProperty.Register("Template_Codigo", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Template_Codigo As String
        Get
            Return CType(GetValue(Template_CodigoProperty), String)
        End Get
        Set(value As String)
            SetValue(Template_CodigoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Template_CadastradosProperty As DependencyProperty = DependencyProperty.Register("Template_Cadastrados", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Template_Cadastrados As String
        Get
            Return CType(GetValue(Template_CadastradosProperty), String)
        End Get
        Set(value As String)
            SetValue(Template_CadastradosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Template_OrdenarProperty As DependencyProperty = DependencyProperty.Register("Template_Ordenar", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Template_Ordenar As String
        Get
            Return CType(GetValue(Template_OrdenarProperty), String)
        End Get
        Set(value As String)
            SetValue(Template_OrdenarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Template_Sem_OrdenacaoProperty As DependencyProperty = DependencyProperty.Register("Template_Sem_Ordenacao", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Template_Sem_Ordenacao As String
        Get
            Return CType(GetValue(Template_Sem_OrdenacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Template_Sem_OrdenacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColumnTemplateNameProperty As DependencyProperty = DependencyProperty.Register("ColumnTemplateName", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property ColumnTemplateName As String
        Get
            Return CType(GetValue(ColumnTemplateNameProperty), String)
        End Get
        Set(value As String)
            SetValue(ColumnTemplateNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TemFiltroProperty As DependencyProperty = DependencyProperty.Register("TemFiltro", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True))

    Public Property TemFiltro As Boolean
        Get
            Return CType(GetValue(TemFiltroProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TemFiltroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Type_FilterProperty As DependencyProperty = DependencyProperty.Register("Type_Filter", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Type_Filter As String
        Get
            Return CType(GetValue(Type_FilterProperty), String)
        End Get
        Set(value As String)
            SetValue(Type_FilterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Filtro_MembroProperty As DependencyProperty = DependencyProperty.Register("Filtro_Membro", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Filtro_Membro As String
        Get
            Return CType(GetValue(Filtro_MembroProperty), String)
        End Get
        Set(value As String)
            SetValue(Filtro_MembroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Applying_FilterProperty As DependencyProperty = DependencyProperty.Register("Applying_Filter", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property Applying_Filter As Boolean
        Get
            Return CType(GetValue(Applying_FilterProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Applying_FilterProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EditavelProperty As DependencyProperty = DependencyProperty.Register("Editavel", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Editavel As Boolean
        Get
            Return CType(GetValue(EditavelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EditavelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EditableProperty As DependencyProperty = DependencyProperty.Register("Editable", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Editable As Boolean
        Get
            Return CType(GetValue(EditableProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EditableProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SomenteLeituraProperty As DependencyProperty = DependencyProperty.Register("SomenteLeitura", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property SomenteLeitura As Boolean
        Get
            Return CType(GetValue(SomenteLeituraProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SomenteLeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ModoProperty As DependencyProperty = DependencyProperty.Register("Modo", GetType(String), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Modo As String
        Get
            Return CType(GetValue(ModoProperty), String)
        End Get
        Set(value As String)
            SetValue(ModoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EnabledProperty As DependencyProperty = DependencyProperty.Register("Enabled", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True))

    Public Property Enabled As Boolean
        Get
            Return CType(GetValue(EnabledProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaxLengthProperty As DependencyProperty = DependencyProperty.Register("MaxLength", GetType(Integer), GetType(JaltaRioDataGridColumn), New PropertyMetadata(0))

    Public Property MaxLength As Integer
        Get
            Return CType(GetValue(MaxLengthProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(MaxLengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CapitalizacaoProperty As DependencyProperty = DependencyProperty.Register("Capitalizacao", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Capitalizacao As String
        Get
            Return CType(GetValue(CapitalizacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(CapitalizacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CellEditingTemplateTextBoxPathProperty As DependencyProperty = DependencyProperty.Register("CellEditingTemplateTextBoxPath", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property CellEditingTemplateTextBoxPath As String
        Get
            Return CType(GetValue(CellEditingTemplateTextBoxPathProperty), String)
        End Get
        Set(value As String)
            SetValue(CellEditingTemplateTextBoxPathProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CellTemplateProperty As DependencyProperty = DependencyProperty.Register("CellTemplate", GetType(DataTemplate), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property CellTemplate As DataTemplate
        Get
            Return CType(GetValue(CellTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(CellTemplateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CellTemplateSelectorProperty As DependencyProperty = DependencyProperty.Register("CellTemplateSelector", GetType(DataTemplateSelector), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property CellTemplateSelector As DataTemplateSelector
        Get
            Return CType(GetValue(CellTemplateSelectorProperty), DataTemplateSelector)
        End Get
        Set(value As DataTemplateSelector)
            SetValue(CellTemplateSelectorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CellTemplateSelectorRetornaItemSecundarioProperty As DependencyProperty = DependencyProperty.Register("CellTemplateSelectorRetornaItemSecundario", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property CellTemplateSelectorRetornaItemSecundario As Boolean
        Get
            Return CType(GetValue(CellTemplateSelectorRetornaItemSecundarioProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(CellTemplateSelectorRetornaItemSecundarioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FontSizeProperty As DependencyProperty = DependencyProperty.Register("FontSize", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(SystemFonts.MessageFontSize))

    Public Property FontSize As Double
        Get
            Return CType(GetValue(FontSizeProperty), Double)
        End Get
        Set(value As Double)
            SetValue(FontSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FontFamilyProperty As DependencyProperty = DependencyProperty.Register("FontFamily", GetType(FontFamily), GetType(JaltaRioDataGridColumn), New PropertyMetadata(SystemFonts.MessageFontFamily))

    Public Property FontFamily As FontFamily
        Get
            Return CType(GetValue(FontFamilyProperty), FontFamily)
        End Get
        Set(value As FontFamily)
            SetValue(FontFamilyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FontWeightProperty As DependencyProperty = DependencyProperty.Register("FontWeight", GetType(FontWeight), GetType(JaltaRioDataGridColumn), New PropertyMetadata(FontWeights.Normal))

    Public Property FontWeight As FontWeight
        Get
            Return CType(GetValue(FontWeightProperty), FontWeight)
        End Get
        Set(value As FontWeight)
            SetValue(FontWeightProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Justificar_TextoProperty As DependencyProperty = DependencyProperty.Register("Justificar_Texto", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Justificar_Texto As String
        Get
            Return CType(GetValue(Justificar_TextoProperty), String)
        End Get
        Set(value As String)
            SetValue(Justificar_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextWrappingProperty As DependencyProperty = DependencyProperty.Register("TextWrapping", GetType(TextWrapping), GetType(JaltaRioDataGridColumn), New PropertyMetadata(TextWrapping.NoWrap))

    Public Property TextWrapping As TextWrapping
        Get
            Return CType(GetValue(TextWrappingProperty), TextWrapping)
        End Get
        Set(value As TextWrapping)
            SetValue(TextWrappingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Margem_TextoProperty As DependencyProperty = DependencyProperty.Register("Margem_Texto", GetType(Thickness), GetType(JaltaRioDataGridColumn))

    Public Property Margem_Texto As Thickness
        Get
            Return CType(GetValue(Margem_TextoProperty), Thickness)
        End Get
        Set(value As Thickness)
            SetValue(Margem_TextoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PaddingProperty As DependencyProperty = DependencyProperty.Register("Padding", GetType(Thickness), GetType(JaltaRioDataGridColumn))

    Public Property Padding As Thickness
        Get
            Return CType(GetValue(PaddingProperty), Thickness)
        End Get
        Set(value As Thickness)
            SetValue(PaddingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MarginProperty As DependencyProperty = DependencyProperty.Register("Margin", GetType(Thickness), GetType(JaltaRioDataGridColumn))

    Public Property Margin As Thickness
        Get
            Return CType(GetValue(MarginProperty), Thickness)
        End Get
        Set(value As Thickness)
            SetValue(MarginProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeightProperty As DependencyProperty = DependencyProperty.Register("Height", GetType(Double), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Double.NaN))

    Public Property Height As Double
        Get
            Return CType(GetValue(HeightProperty), Double)
        End Get
        Set(value As Double)
            SetValue(HeightProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HorizontalAlignmentProperty As DependencyProperty = DependencyProperty.Register("HorizontalAlignment", GetType(HorizontalAlignment), GetType(JaltaRioDataGridColumn), New PropertyMetadata(HorizontalAlignment.Stretch))

    Public Property HorizontalAlignment As HorizontalAlignment
        Get
            Return CType(GetValue(HorizontalAlignmentProperty), HorizontalAlignment)
        End Get
        Set(value As HorizontalAlignment)
            SetValue(HorizontalAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VerticalAlignmentProperty As DependencyProperty = DependencyProperty.Register("VerticalAlignment", GetType(VerticalAlignment), GetType(JaltaRioDataGridColumn), New PropertyMetadata(VerticalAlignment.Center))

    Public Property VerticalAlignment As VerticalAlignment
        Get
            Return CType(GetValue(VerticalAlignmentProperty), VerticalAlignment)
        End Get
        Set(value As VerticalAlignment)
            SetValue(VerticalAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HorizontalContentAlignmentProperty As DependencyProperty = DependencyProperty.Register("HorizontalContentAlignment", GetType(HorizontalAlignment), GetType(JaltaRioDataGridColumn), New PropertyMetadata(HorizontalAlignment.Stretch))

    Public Property HorizontalContentAlignment As HorizontalAlignment
        Get
            Return CType(GetValue(HorizontalContentAlignmentProperty), HorizontalAlignment)
        End Get
        Set(value As HorizontalAlignment)
            SetValue(HorizontalContentAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipCelulaProperty As DependencyProperty = DependencyProperty.Register("ToolTipCelula", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property ToolTipCelula As String
        Get
            Return CType(GetValue(ToolTipCelulaProperty), String)
        End Get
        Set(value As String)
            SetValue(ToolTipCelulaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CarimboProperty As DependencyProperty = DependencyProperty.Register("Carimbo", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Carimbo As String
        Get
            Return CType(GetValue(CarimboProperty), String)
        End Get
        Set(value As String)
            SetValue(CarimboProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TabStopProperty As DependencyProperty = DependencyProperty.Register("TabStop", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True))

    Public Property TabStop As Boolean
        Get
            Return CType(GetValue(TabStopProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(TabStopProperty, value)
        End Set
    End Property

    Public Shared ReadOnly OrdemProperty As DependencyProperty = DependencyProperty.Register("Ordem", GetType(Integer), GetType(JaltaRioDataGridColumn), New PropertyMetadata(0))

    Public Property Ordem As Integer
        Get
            Return CType(GetValue(OrdemProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(OrdemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Cor_Fundo_Padrao_LinhaProperty As DependencyProperty = DependencyProperty.Register("Cor_Fundo_Padrao_Linha", GetType(Boolean), GetType(JaltaRioDataGridColumn), New PropertyMetadata(True))

    Public Property Cor_Fundo_Padrao_Linha As Boolean
        Get
            Return CType(GetValue(Cor_Fundo_Padrao_LinhaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Cor_Fundo_Padrao_LinhaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FormatProperty As DependencyProperty = DependencyProperty.Register("Format", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Format As String
        Get
            Return CType(GetValue(FormatProperty), String)
        End Get
        Set(value As String)
            SetValue(FormatProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MascaraProperty As DependencyProperty = DependencyProperty.Register("Mascara", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Mascara As String
        Get
            Return CType(GetValue(MascaraProperty), String)
        End Get
        Set(value As String)
            SetValue(MascaraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_SiglaProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Sigla", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property Mostrar_Sigla As Boolean
        Get
            Return CType(GetValue(Mostrar_SiglaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_SiglaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExibirRodapeProperty As DependencyProperty = DependencyProperty.Register("ExibirRodape", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property ExibirRodape As Boolean
        Get
            Return CType(GetValue(ExibirRodapeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ExibirRodapeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TituloRodapeProperty As DependencyProperty = DependencyProperty.Register("TituloRodape", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property TituloRodape As String
        Get
            Return CType(GetValue(TituloRodapeProperty), String)
        End Get
        Set(value As String)
            SetValue(TituloRodapeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Style_IdealSoftProperty As DependencyProperty = DependencyProperty.Register("Style_IdealSoft", GetType(Style), GetType(JaltaRioDataGridColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Style_IdealSoft As Style
        Get
            Return CType(GetValue(Style_IdealSoftProperty), Style)
        End Get
        Set(value As Style)
            SetValue(Style_IdealSoftProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Campo_Chave_Manutencao_TelaProperty As DependencyProperty = DependencyProperty.Register("Campo_Chave_Manutencao_Tela", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Campo_Chave_Manutencao_Tela As String
        Get
            Return CType(GetValue(Campo_Chave_Manutencao_TelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Campo_Chave_Manutencao_TelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_DisplayProperty As DependencyProperty = DependencyProperty.Register("Coluna_Display", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property Coluna_Display As String
        Get
            Return CType(GetValue(Coluna_DisplayProperty), String)
        End Get
        Set(value As String)
            SetValue(Coluna_DisplayProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Podera_Ter_FracionadoProperty As DependencyProperty = DependencyProperty.Register("Podera_Ter_Fracionado", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property Podera_Ter_Fracionado As Boolean
        Get
            Return CType(GetValue(Podera_Ter_FracionadoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Podera_Ter_FracionadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostraIDoAutoCompleteProperty As DependencyProperty = DependencyProperty.Register("MostraIDoAutoComplete", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property MostraIDoAutoComplete As Boolean
        Get
            Return CType(GetValue(MostraIDoAutoCompleteProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostraIDoAutoCompleteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ControladorProperty As DependencyProperty = DependencyProperty.Register("Controlador", GetType(Object), GetType(JaltaRioDataGridColumn))

    Public Property Controlador As Object
        Get
            Return GetValue(ControladorProperty)
        End Get
        Set(value As Object)
            SetValue(ControladorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Text_ChaveProperty As DependencyProperty = DependencyProperty.Register("Text_Chave", GetType(Object), GetType(JaltaRioDataGridColumn))

    Public Property Text_Chave As Object
        Get
            Return GetValue(Text_ChaveProperty)
        End Get
        Set(value As Object)
            SetValue(Text_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_ChaveProperty As DependencyProperty = DependencyProperty.Register("Valor_Chave", GetType(Object), GetType(JaltaRioDataGridColumn))

    Public Property Valor_Chave As Object
        Get
            Return GetValue(Valor_ChaveProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_ChaveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_DetalheProperty As DependencyProperty = DependencyProperty.Register("Valor_Detalhe", GetType(Object), GetType(JaltaRioDataGridColumn))

    Public Property Valor_Detalhe As Object
        Get
            Return GetValue(Valor_DetalheProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_DetalheProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Valor_SalvarProperty As DependencyProperty = DependencyProperty.Register("Valor_Salvar", GetType(Object), GetType(JaltaRioDataGridColumn))

    Public Property Valor_Salvar As Object
        Get
            Return GetValue(Valor_SalvarProperty)
        End Get
        Set(value As Object)
            SetValue(Valor_SalvarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SimboloMoedaProperty As DependencyProperty = DependencyProperty.Register("SimboloMoeda", GetType(String), GetType(JaltaRioDataGridColumn))

    Public Property SimboloMoeda As String
        Get
            Return CType(GetValue(SimboloMoedaProperty), String)
        End Get
        Set(value As String)
            SetValue(SimboloMoedaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Apresenta_ContadorProperty As DependencyProperty = DependencyProperty.Register("Apresenta_Contador", GetType(Boolean), GetType(JaltaRioDataGridColumn))

    Public Property Apresenta_Contador As Boolean
        Get
            Return CType(GetValue(Apresenta_ContadorProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Apresenta_ContadorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_ClickProperty As DependencyProperty = DependencyProperty.Register("Coluna_Click", GetType(Object), GetType(JaltaRioDataGridColumn))

    Public Property Coluna_Click As Object
        Get
            Return GetValue(Coluna_ClickProperty)
        End Get
        Set(value As Object)
            SetValue(Coluna_ClickProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_Dupla_ClickProperty As DependencyProperty = DependencyProperty.Register("Coluna_Dupla_Click", GetType(Object), GetType(JaltaRioDataGridColumn))

    Public Property Coluna_Dupla_Click As Object
        Get
            Return GetValue(Coluna_Dupla_ClickProperty)
        End Get
        Set(value As Object)
            SetValue(Coluna_Dupla_ClickProperty, value)
        End Set
    End Property


    Public Shared ReadOnly ForegroundProperty As DependencyProperty = DependencyProperty.Register("Foreground", GetType(Brush), GetType(JaltaRioDataGridColumn))

    Public Property Foreground As Brush
        Get
            Return CType(GetValue(ForegroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(ForegroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BackgroundProperty As DependencyProperty = DependencyProperty.Register("Background", GetType(Brush), GetType(JaltaRioDataGridColumn))

    ''' <summary>The background of the text of the column's cells (also set through the column's Style).</summary>
    Public Property Background As Brush
        Get
            Return CType(GetValue(BackgroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(BackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StyleProperty As DependencyProperty = DependencyProperty.Register("Style", GetType(Style), GetType(JaltaRioDataGridColumn))

    ''' <summary>A style for the column's cells written against the column: its setters and data triggers are given to the cell's text.</summary>
    Public Property Style As Style
        Get
            Return CType(GetValue(StyleProperty), Style)
        End Get
        Set(value As Style)
            SetValue(StyleProperty, value)
        End Set
    End Property

    Private _CellBackground As Object

    ''' <summary>The background of the cells: a brush, or a binding evaluated on each row.</summary>
    Public Property CellBackground As Object
        Get
            Return _CellBackground
        End Get
        Set(value As Object)
            _CellBackground = value
        End Set
    End Property

    ''' <summary>The binding of the cell under its older names: they all set the column's Binding.</summary>
    Public Property Binding_IdealSoft As BindingBase
        Get
            Return Binding
        End Get
        Set(value As BindingBase)
            Binding = value
        End Set
    End Property

    Public Property Valor As BindingBase
        Get
            Return Binding
        End Get
        Set(value As BindingBase)
            Binding = value
        End Set
    End Property

    Public Property DisplayMemberBinding As BindingBase
        Get
            Return Binding
        End Get
        Set(value As BindingBase)
            Binding = value
        End Set
    End Property

    Private _IsEnabled As Object = True

    ''' <summary>Whether the cells take input: a value, or a binding evaluated on each row.</summary>
    Public Property IsEnabled As Object
        Get
            Return _IsEnabled
        End Get
        Set(value As Object)
            _IsEnabled = value
        End Set
    End Property

    ''' <summary>The grid the column is in.</summary>
    Public ReadOnly Property DataGrid_Pai As DataGrid
        Get
            Return TryCast(GetType(DataGridColumn).GetProperty("DataGridOwner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Me, Nothing), DataGrid)
        End Get
    End Property

    ''' <summary>The member path the column shows: its binding's path, else the member it sorts by.</summary>
    Public Overridable ReadOnly Property Caminho_Valor As String
        Get
            Dim Ligacao = TryCast(Binding, Binding)
            If Ligacao IsNot Nothing AndAlso Ligacao.Path IsNot Nothing AndAlso Ligacao.Path.Path <> "" Then Return Ligacao.Path.Path
            Return SortMemberPath
        End Get
    End Property

    Private Shared Sub Propriedade_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, JaltaRioDataGridColumn).Aplicar(e.Property.Name, e.NewValue)
    End Sub

    ''' <summary>The older and shorter names set the grid column's own properties.</summary>
    Protected Overridable Sub Aplicar(Nome As String, Valor As Object)
        Select Case Nome
            Case "Cabecalho", "Titulo", "Nome_Exibicao"
                If Valor IsNot Nothing Then Header = Valor
            Case "CabecalhoTemplate"
                HeaderTemplate = Valor
            Case "ColumnWidth", "Largura"
                Width = Valor
            Case "Tamanho"
                If Not String.IsNullOrWhiteSpace(Valor) Then Width = Ler_Largura(Valor)
            Case "Min_Width", "Tamanho_Minimo", "Minimum_Width", "Width_Min", "Coluna_Minima_Largura"
                MinWidth = Valor
            Case "Verificar_Largura_Cabecalho"
                If Valor > MinWidth Then MinWidth = Valor
            Case "Width_Max", "Coluna_Maxima_Largura"
                MaxWidth = Valor
            Case "Visivel", "Visivel_Padrao", "IsVisible"
                Visibility = If(CBool(Valor), Visibility.Visible, Visibility.Collapsed)
            Case "JaltaRioDataGrid_Coluna_Visivel"
                If TypeOf Valor Is Boolean Then Visibility = If(CBool(Valor), Visibility.Visible, Visibility.Collapsed)
            Case "Target_Property", "Sort_Property", "Field", "Coluna_Ordem"
                If String.IsNullOrEmpty(SortMemberPath) Then SortMemberPath = Valor
            Case "ColumnName", "ValorPath"
                If Binding Is Nothing AndAlso Not String.IsNullOrEmpty(Valor) Then Binding = New Binding(Valor)
            Case "Editavel", "Editable"
                IsReadOnly = Not CBool(Valor)
            Case "SomenteLeitura"
                IsReadOnly = CBool(Valor)
            Case "Modo"
                If String.Equals(Valor, "Travar", StringComparison.OrdinalIgnoreCase) Then IsReadOnly = True
            Case "Sortable"
                CanUserSort = Valor
            Case "Movable", "CanUserReorderColumn"
                CanUserReorder = Valor
            Case "Resizable"
                CanUserResize = Valor
            Case "AutoSortMode"
                If String.Equals(Valor, "Desativado", StringComparison.OrdinalIgnoreCase) Then CanUserSort = False
            Case "Style_IdealSoft"
                CellStyle = Valor
            Case "CellTemplate", "CellTemplateSelector"
                NotifyPropertyChanged(Nome)
            Case "Tooltip_Texto", "Descricao_Suspensa_Coluna", "HeaderHorizontalAlignment"
                Aplicar_Estilo_Cabecalho(Nothing)
        End Select
    End Sub

    ''' <summary>A width written as "Auto", "70", "2*" or "50%" (a share of the room left).</summary>
    Public Shared Function Ler_Largura(Texto As String) As DataGridLength
        Texto = Texto.Trim
        If Texto.EndsWith("%") Then Return New DataGridLength(Double.Parse(Texto.TrimEnd("%"c), CultureInfo.InvariantCulture), DataGridLengthUnitType.Star)
        Return CType(New DataGridLengthConverter().ConvertFromInvariantString(Texto), DataGridLength)
    End Function

    ''' <summary>Called by the grid when the column enters it: header tooltip and alignment, the first template named by key.</summary>
    Friend Overridable Sub Ao_Entrar_Na_Grade(Grade As DataGrid)
        Aplicar_Estilo_Cabecalho(Grade)
        If CellTemplate Is Nothing AndAlso Not String.IsNullOrEmpty(Template_Nome) Then
            CellTemplate = TryCast(Grade.TryFindResource(Template_Nome), DataTemplate)
        End If
        If CellTemplate Is Nothing AndAlso Not String.IsNullOrEmpty(Template_Sem_Ordenacao) Then
            CellTemplate = TryCast(Grade.TryFindResource(Template_Sem_Ordenacao), DataTemplate)
        End If
    End Sub

    Private _Estilo_Cabecalho As Style

    Private Sub Aplicar_Estilo_Cabecalho(Grade As DataGrid)
        Dim Dica As String = If(Not String.IsNullOrEmpty(Tooltip_Texto), Tooltip_Texto, Descricao_Suspensa_Coluna)
        Dim Alinhamento = HeaderHorizontalAlignment
        If String.IsNullOrEmpty(Dica) AndAlso ReadLocalValue(HeaderHorizontalAlignmentProperty) Is DependencyProperty.UnsetValue Then Exit Sub

        Dim Base As Style = If(HeaderStyle IsNot _Estilo_Cabecalho, HeaderStyle, If(_Estilo_Cabecalho IsNot Nothing, _Estilo_Cabecalho.BasedOn, Nothing))
        If Base Is Nothing AndAlso Grade IsNot Nothing Then Base = Grade.ColumnHeaderStyle
        Dim Estilo As New Style(GetType(DataGridColumnHeader), Base)
        If Not String.IsNullOrEmpty(Dica) Then Estilo.Setters.Add(New Setter(FrameworkElement.ToolTipProperty, Dica))
        If ReadLocalValue(HeaderHorizontalAlignmentProperty) IsNot DependencyProperty.UnsetValue Then
            Estilo.Setters.Add(New Setter(Control.HorizontalContentAlignmentProperty, Alinhamento))
        End If
        _Estilo_Cabecalho = Estilo
        HeaderStyle = Estilo
    End Sub

    ''' <summary>The format of the shown value (a numeric or date format, "{0:c}"...); Nothing shows the value as it is.</summary>
    Public Overridable Function Formato() As String
        If Not String.IsNullOrEmpty(Mascara) Then Return Mascara
        If String.Equals(Format, "MOEDA", StringComparison.OrdinalIgnoreCase) Then Return "C2"
        Return Nothing
    End Function

    Protected Overridable Function Alinhamento_Texto() As TextAlignment
        Select Case If(Justificar_Texto, "").ToUpperInvariant()
            Case "CENTRALIZADO", "CENTRO" : Return TextAlignment.Center
            Case "DIREITA" : Return TextAlignment.Right
            Case "ESQUERDA" : Return TextAlignment.Left
        End Select
        Return TextAlignment.Left
    End Function

    ''' <summary>The binding the cell shows, with the column's format when its own binding has none.</summary>
    Protected Function Ligacao_Exibicao() As BindingBase
        Dim Original = TryCast(Binding, Binding)
        Dim Formatacao = Formato()
        If Original Is Nothing OrElse String.IsNullOrEmpty(Formatacao) OrElse Not String.IsNullOrEmpty(Original.StringFormat) Then Return Binding

        Dim Copia As New Binding With {.Path = Original.Path, .Mode = Original.Mode, .Converter = Original.Converter,
                                       .ConverterParameter = Original.ConverterParameter, .UpdateSourceTrigger = Original.UpdateSourceTrigger,
                                       .StringFormat = If(Formatacao.Contains("{0"), Formatacao, "{0:" & Formatacao & "}"),
                                       .ConverterCulture = Cultura, .TargetNullValue = Original.TargetNullValue}
        If Original.ElementName IsNot Nothing Then Copia.ElementName = Original.ElementName
        If Original.RelativeSource IsNot Nothing Then Copia.RelativeSource = Original.RelativeSource
        If Original.Source IsNot Nothing Then Copia.Source = Original.Source
        Return Copia
    End Function

    Protected Overrides Function GenerateElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Elemento As FrameworkElement
        If CellTemplate IsNot Nothing OrElse CellTemplateSelector IsNot Nothing Then
            ' A template is given the whole row, as in a template column.
            Dim Apresentador As New ContentPresenter With {.ContentTemplate = CellTemplate, .ContentTemplateSelector = CellTemplateSelector}
            Apresentador.SetBinding(ContentPresenter.ContentProperty, New Binding())
            Elemento = Apresentador
        Else
            Elemento = Gerar_Elemento(cell, dataItem)
        End If
        Preparar_Elemento(Elemento)
        If cell IsNot Nothing Then
            If TypeOf _CellBackground Is BindingBase Then
                BindingOperations.SetBinding(cell, Control.BackgroundProperty, DirectCast(_CellBackground, BindingBase))
            ElseIf TypeOf _CellBackground Is Brush Then
                cell.Background = DirectCast(_CellBackground, Brush)
            End If
        End If
        Return Elemento
    End Function

    ''' <summary>The cell of a column without template: a text.</summary>
    Protected Overridable Function Gerar_Elemento(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Texto As New TextBlock With {.TextWrapping = TextWrapping, .TextAlignment = Alinhamento_Texto(), .Padding = Padding}
        If ReadLocalValue(Margem_TextoProperty) IsNot DependencyProperty.UnsetValue Then Texto.Margin = Margem_Texto
        Aplicar_Fonte(Texto)
        If Foreground IsNot Nothing Then Texto.Foreground = Foreground
        If Background IsNot Nothing Then Texto.Background = Background
        Texto.Style = If(ElementStyle, Estilo_Do_Texto())
        Dim Ligacao = Ligacao_Exibicao()
        If Ligacao IsNot Nothing Then BindingOperations.SetBinding(Texto, TextBlock.TextProperty, Ligacao)
        Return Texto
    End Function

    Private _Estilo_Texto As Style
    Private _Estilo_Convertido As Style

    ''' <summary>The column's Style turned into a style of the cell's text: setters and data triggers of properties the text also has.</summary>
    Private Function Estilo_Do_Texto() As Style
        If Style Is Nothing Then Return Nothing
        If Style Is _Estilo_Convertido Then Return _Estilo_Texto
        Dim Convertido As New Style(GetType(TextBlock))
        For Each Ajuste In Style.Setters.OfType(Of Setter)()
            Dim Propriedade = Propriedade_Do_Texto(Ajuste.Property)
            If Propriedade IsNot Nothing Then Convertido.Setters.Add(New Setter(Propriedade, Ajuste.Value))
        Next
        For Each Gatilho In Style.Triggers.OfType(Of DataTrigger)()
            Dim Novo As New DataTrigger With {.Binding = Gatilho.Binding, .Value = Gatilho.Value}
            For Each Ajuste In Gatilho.Setters.OfType(Of Setter)()
                Dim Propriedade = Propriedade_Do_Texto(Ajuste.Property)
                If Propriedade IsNot Nothing Then Novo.Setters.Add(New Setter(Propriedade, Ajuste.Value))
            Next
            Convertido.Triggers.Add(Novo)
        Next
        _Estilo_Convertido = Style
        _Estilo_Texto = Convertido
        Return Convertido
    End Function

    Private Shared Function Propriedade_Do_Texto(Propriedade As DependencyProperty) As DependencyProperty
        If Propriedade Is Nothing Then Return Nothing
        Dim Descritor = DependencyPropertyDescriptor.FromName(Propriedade.Name, GetType(TextBlock), GetType(TextBlock))
        Return If(Descritor Is Nothing, Nothing, Descritor.DependencyProperty)
    End Function

    Protected Sub Aplicar_Fonte(Elemento As DependencyObject)
        If ReadLocalValue(FontSizeProperty) IsNot DependencyProperty.UnsetValue Then Elemento.SetValue(TextElement.FontSizeProperty, FontSize)
        If ReadLocalValue(FontFamilyProperty) IsNot DependencyProperty.UnsetValue Then Elemento.SetValue(TextElement.FontFamilyProperty, FontFamily)
        If ReadLocalValue(FontWeightProperty) IsNot DependencyProperty.UnsetValue Then Elemento.SetValue(TextElement.FontWeightProperty, FontWeight)
    End Sub

    ''' <summary>What the column sets on any cell: alignment, margin, height, tooltip, whether it takes input.</summary>
    Protected Overridable Sub Preparar_Elemento(Elemento As FrameworkElement)
        If ReadLocalValue(HorizontalAlignmentProperty) IsNot DependencyProperty.UnsetValue Then Elemento.HorizontalAlignment = HorizontalAlignment
        If ReadLocalValue(VerticalAlignmentProperty) IsNot DependencyProperty.UnsetValue Then Elemento.VerticalAlignment = VerticalAlignment
        If ReadLocalValue(MarginProperty) IsNot DependencyProperty.UnsetValue Then Elemento.Margin = Margin
        If Not Double.IsNaN(Height) Then Elemento.Height = Height
        Dim Dica = If(Not String.IsNullOrEmpty(ToolTipCelula), ToolTipCelula, Carimbo)
        If Not String.IsNullOrEmpty(Dica) Then Elemento.ToolTip = Dica
        If Not Enabled Then Elemento.IsEnabled = False
        If TypeOf _IsEnabled Is BindingBase Then
            BindingOperations.SetBinding(Elemento, UIElement.IsEnabledProperty, DirectCast(_IsEnabled, BindingBase))
        ElseIf _IsEnabled IsNot Nothing AndAlso Not CBool(_IsEnabled) Then
            Elemento.IsEnabled = False
        End If
        If Not TabStop Then Elemento.Focusable = False
    End Sub

    ''' <summary>A new cell template redraws the cells not being edited.</summary>
    Protected Overrides Sub RefreshCellContent(element As FrameworkElement, propertyName As String)
        Dim Celula = TryCast(element, DataGridCell)
        If Celula IsNot Nothing AndAlso Not Celula.IsEditing AndAlso (propertyName = "CellTemplate" OrElse propertyName = "CellTemplateSelector") Then
            Celula.Content = GenerateElement(Celula, Celula.DataContext)
        Else
            MyBase.RefreshCellContent(element, propertyName)
        End If
    End Sub

    Protected Overrides Function GenerateEditingElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        If IsReadOnly OrElse (Binding Is Nothing AndAlso String.IsNullOrEmpty(CellEditingTemplateTextBoxPath)) Then Return GenerateElement(cell, dataItem)

        Dim Caixa = Gerar_Caixa_Edicao()
        Caixa.TextAlignment = Alinhamento_Texto() : Caixa.Padding = Padding : Caixa.MaxLength = MaxLength : Caixa.BorderThickness = New Thickness(0)
        If String.Equals(Capitalizacao, "Maiusculas", StringComparison.OrdinalIgnoreCase) Then Caixa.CharacterCasing = CharacterCasing.Upper
        Aplicar_Fonte(Caixa)
        If EditingElementStyle IsNot Nothing Then Caixa.Style = EditingElementStyle
        If Not String.IsNullOrEmpty(CellEditingTemplateTextBoxPath) Then
            Caixa.SetBinding(TextBox.TextProperty, New Binding(CellEditingTemplateTextBoxPath) With {.Mode = BindingMode.TwoWay})
        Else
            BindingOperations.SetBinding(Caixa, TextBox.TextProperty, Binding)
        End If
        Preparar_Elemento(Caixa)
        Return Caixa
    End Function

    ''' <summary>The box a cell is edited in.</summary>
    Protected Overridable Function Gerar_Caixa_Edicao() As TextBox
        Return New TextBox
    End Function

    Protected Overrides Function PrepareCellForEdit(editingElement As FrameworkElement, editingEventArgs As RoutedEventArgs) As Object
        Dim Caixa = TryCast(editingElement, TextBox)
        If Caixa Is Nothing Then Return Nothing
        Caixa.Focus()
        Caixa.SelectAll()
        Return Caixa.Text
    End Function

    Protected Overrides Sub CancelCellEdit(editingElement As FrameworkElement, uneditedValue As Object)
        Dim Caixa = TryCast(editingElement, TextBox)
        If Caixa IsNot Nothing Then
            Dim Expressao = Caixa.GetBindingExpression(TextBox.TextProperty)
            If Expressao IsNot Nothing Then Expressao.UpdateTarget()
        End If
    End Sub

End Class
