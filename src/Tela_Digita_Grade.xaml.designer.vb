Option Strict On
Option Explicit On


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Tela_Digita_Grade
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector, Global.System.Windows.Markup.IStyleConnector
    
    Friend WithEvents OnMouseEnter2_BeginStoryboard1 As Global.System.Windows.Media.Animation.BeginStoryboard
    
    Friend WithEvents OnMouseLeave1_BeginStoryboard1 As Global.System.Windows.Media.Animation.BeginStoryboard
    
    Friend WithEvents Tela_Raiz_Digita_Grade As Global.System.Windows.Controls.Grid
    
    Friend WithEvents Tela_Em_Si_Digita_Grade As Global.System.Windows.Controls.Grid
    
    Friend WithEvents Cab_Nome As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents Buscar_Produto_Grade As Global.JaltaRioControls.JaltaRioTextBox
    
    Friend WithEvents Buscar_Produto_Grade_Nome As Global.JaltaRioControls.JaltaRioTextBox
    
    Friend WithEvents Buscar_Cor As Global.JaltaRioControls.JaltaRioTextBox
    
    Friend WithEvents Buscar_Cor_Nome As Global.JaltaRioControls.JaltaRioTextBox
    
    Friend WithEvents Grid_Foto As Global.System.Windows.Controls.Grid
    
    Friend WithEvents Lista_Combinacao As Global.JaltaRioControls.JaltaRioListBox
    
    Friend WithEvents Barra_Preco As Global.System.Windows.Controls.Border
    
    Friend WithEvents Etiqueta As Global.JaltaRioControls.JaltaRioTextBox
    
    Friend WithEvents Preco_Campo As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    Friend WithEvents Label_Desc As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents Desc_Campo As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    Friend WithEvents ICMS_Campo As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    Friend WithEvents IPI_Campo As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    Friend WithEvents B_Ok As Global.JaltaRioControls.JaltaRioButton
    
    Friend WithEvents Grid_Produtos_Grade As Global.JaltaRioControls.JaltaRioDataGrid
    
    Friend WithEvents Coluna_Unidade_Venda As Global.JaltaRioControls.JaltaRioDataGridColuna_Template
    
    Friend WithEvents Coluna_Tamanho As Global.JaltaRioControls.JaltaRioDataGridColuna_Template
    
    Friend WithEvents Coluna_Cor As Global.JaltaRioControls.JaltaRioDataGridColuna_Template
    
    Friend WithEvents Coluna_Adicional1 As Global.JaltaRioControls.JaltaRioDataGridColuna_Texto
    
    Friend WithEvents Coluna_Adicional2 As Global.JaltaRioControls.JaltaRioDataGridColuna_Texto
    
    Friend WithEvents Coluna_Adicional3 As Global.JaltaRioControls.JaltaRioDataGridColuna_Texto
    
    Friend WithEvents Coluna_Adicional4 As Global.JaltaRioControls.JaltaRioDataGridColuna_Texto
    
    Friend WithEvents Coluna_Adicional5 As Global.JaltaRioControls.JaltaRioDataGridColuna_Texto
    
    Friend WithEvents Coluna_Adicional6 As Global.JaltaRioControls.JaltaRioDataGridColuna_Texto
    
    Friend WithEvents PART_Remover As Global.JaltaRioControls.JaltaRioButton
    
    Friend WithEvents Part_Remover_Todos As Global.JaltaRioControls.JaltaRioButton
    
    Friend WithEvents B_Retorna_Grade As Global.JaltaRioControls.JaltaRioButton
    
    Friend WithEvents B_Recomecar As Global.JaltaRioControls.JaltaRioButton
    
    Friend WithEvents B_Cancelar As Global.JaltaRioControls.JaltaRioButton
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/S9_Telas;component/movimentos/digita%20grade/tela_digita_grade.xaml", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 2) Then
            Me.OnMouseEnter2_BeginStoryboard1 = CType(target,Global.System.Windows.Media.Animation.BeginStoryboard)
            Return
        End If
        If (connectionId = 3) Then
            Me.OnMouseLeave1_BeginStoryboard1 = CType(target,Global.System.Windows.Media.Animation.BeginStoryboard)
            Return
        End If
        If (connectionId = 4) Then
            Me.Tela_Raiz_Digita_Grade = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 5) Then
            Me.Tela_Em_Si_Digita_Grade = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 6) Then
            Me.Cab_Nome = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 7) Then
            Me.Buscar_Produto_Grade = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.Buscar_Produto_Grade_Nome = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.Buscar_Cor = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 10) Then
            Me.Buscar_Cor_Nome = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 11) Then
            Me.Grid_Foto = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 12) Then
            Me.Lista_Combinacao = CType(target,Global.JaltaRioControls.JaltaRioListBox)
            Return
        End If
        If (connectionId = 13) Then
            Me.Barra_Preco = CType(target,Global.System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 14) Then
            Me.Etiqueta = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 15) Then
            Me.Preco_Campo = CType(target,Global.JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 16) Then
            Me.Label_Desc = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 17) Then
            Me.Desc_Campo = CType(target,Global.JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 18) Then
            Me.ICMS_Campo = CType(target,Global.JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 19) Then
            Me.IPI_Campo = CType(target,Global.JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 20) Then
            Me.B_Ok = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 21) Then
            Me.Grid_Produtos_Grade = CType(target,Global.JaltaRioControls.JaltaRioDataGrid)
            Return
        End If
        If (connectionId = 22) Then
            Me.Coluna_Unidade_Venda = CType(target,Global.JaltaRioControls.JaltaRioDataGridColuna_Template)
            Return
        End If
        If (connectionId = 23) Then
            Me.Coluna_Tamanho = CType(target,Global.JaltaRioControls.JaltaRioDataGridColuna_Template)
            Return
        End If
        If (connectionId = 24) Then
            Me.Coluna_Cor = CType(target,Global.JaltaRioControls.JaltaRioDataGridColuna_Template)
            Return
        End If
        If (connectionId = 25) Then
            Me.Coluna_Adicional1 = CType(target,Global.JaltaRioControls.JaltaRioDataGridColuna_Texto)
            Return
        End If
        If (connectionId = 26) Then
            Me.Coluna_Adicional2 = CType(target,Global.JaltaRioControls.JaltaRioDataGridColuna_Texto)
            Return
        End If
        If (connectionId = 27) Then
            Me.Coluna_Adicional3 = CType(target,Global.JaltaRioControls.JaltaRioDataGridColuna_Texto)
            Return
        End If
        If (connectionId = 28) Then
            Me.Coluna_Adicional4 = CType(target,Global.JaltaRioControls.JaltaRioDataGridColuna_Texto)
            Return
        End If
        If (connectionId = 29) Then
            Me.Coluna_Adicional5 = CType(target,Global.JaltaRioControls.JaltaRioDataGridColuna_Texto)
            Return
        End If
        If (connectionId = 30) Then
            Me.Coluna_Adicional6 = CType(target,Global.JaltaRioControls.JaltaRioDataGridColuna_Texto)
            Return
        End If
        If (connectionId = 31) Then
            Me.PART_Remover = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 32) Then
            Me.Part_Remover_Todos = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 33) Then
            Me.B_Retorna_Grade = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 34) Then
            Me.B_Recomecar = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 35) Then
            Me.B_Cancelar = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IStyleConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IStyleConnector.Connect
        If (connectionId = 1) Then
            
            Dim returnValue As Global.JaltaRioControls.JaltaRioTextBoxNumerico = CType(target,Global.JaltaRioControls.JaltaRioTextBoxNumerico)
            AddHandler returnValue.Valor_Changed, New Global.System.Windows.RoutedEventHandler(AddressOf Me.Valor_Valor_Changed)
        End If
    End Sub
End Class
