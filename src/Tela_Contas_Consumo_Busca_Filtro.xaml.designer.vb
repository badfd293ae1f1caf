<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class TelaContasConsumoBuscaFiltro
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Contas_Consumo_Busca_Filtro As S9_Telas.TelaContasConsumoBuscaFiltro
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents M_Tipos_Consumo As Global.JaltaRioControls.JaltaRioMenuItem
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Check_Agua As Global.JaltaRioControls.JaltaRioCheckBox
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Check_Eletricidade As Global.JaltaRioControls.JaltaRioCheckBox
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Check_Gas As Global.JaltaRioControls.JaltaRioCheckBox
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Check_Telefonia As Global.JaltaRioControls.JaltaRioCheckBox
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Check_Comunicacao As Global.JaltaRioControls.JaltaRioCheckBox
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Tipos_de_Consumo As Global.System.Windows.Controls.TextBlock
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents M_Data_Emissao As Global.JaltaRioControls.JaltaRioMenuItem
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItem_Data_Emissao As Global.JaltaRioControls.JaltaRioMenuItem
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents DatePicker_Data_Emissao As Global.JaltaRioControls.JaltaRioDatePicker
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents M_Data_Entrada As Global.JaltaRioControls.JaltaRioMenuItem
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents MenuItem_Data_Entrada As Global.JaltaRioControls.JaltaRioMenuItem
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents DatePicker_Data_Entrada As Global.JaltaRioControls.JaltaRioDatePicker
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents M_Fornecedor As Global.JaltaRioControls.JaltaRioMenuItem
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents TextBusca_Fornec As Global.JaltaRioControls.JaltaRioTextBox
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Fornec As Global.JaltaRioControls.JaltaRioTextBox
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Fornecedor As Global.System.Windows.Controls.TextBlock
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents M_Nota_Fiscal As Global.JaltaRioControls.JaltaRioMenuItem
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Nota_Fiscal As Global.JaltaRioControls.JaltaRioTextBox
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Gravar As Global.JaltaRioControls.JaltaRioButton
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents B_Limpar As Global.JaltaRioControls.JaltaRioButton
    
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
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/S9_Telas;component/movimentos/contas%20de%20consumo/tela_contas_consumo_busca_f"& _ 
                "iltro.xaml", Global.System.UriKind.Relative)
        
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela_Contas_Consumo_Busca_Filtro = CType(target,S9_Telas.TelaContasConsumoBuscaFiltro)
            Return
        End If
        If (connectionId = 2) Then
            Me.M_Tipos_Consumo = CType(target,Global.JaltaRioControls.JaltaRioMenuItem)
            Return
        End If
        If (connectionId = 3) Then
            Me.Check_Agua = CType(target,Global.JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 4) Then
            Me.Check_Eletricidade = CType(target,Global.JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.Check_Gas = CType(target,Global.JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.Check_Telefonia = CType(target,Global.JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Check_Comunicacao = CType(target,Global.JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.Text_Tipos_de_Consumo = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 9) Then
            Me.M_Data_Emissao = CType(target,Global.JaltaRioControls.JaltaRioMenuItem)
            Return
        End If
        If (connectionId = 10) Then
            Me.MenuItem_Data_Emissao = CType(target,Global.JaltaRioControls.JaltaRioMenuItem)
            Return
        End If
        If (connectionId = 11) Then
            Me.DatePicker_Data_Emissao = CType(target,Global.JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 12) Then
            Me.M_Data_Entrada = CType(target,Global.JaltaRioControls.JaltaRioMenuItem)
            Return
        End If
        If (connectionId = 13) Then
            Me.MenuItem_Data_Entrada = CType(target,Global.JaltaRioControls.JaltaRioMenuItem)
            Return
        End If
        If (connectionId = 14) Then
            Me.DatePicker_Data_Entrada = CType(target,Global.JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 15) Then
            Me.M_Fornecedor = CType(target,Global.JaltaRioControls.JaltaRioMenuItem)
            Return
        End If
        If (connectionId = 16) Then
            Me.TextBusca_Fornec = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 17) Then
            Me.Text_Fornec = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 18) Then
            Me.Text_Fornecedor = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 19) Then
            Me.M_Nota_Fiscal = CType(target,Global.JaltaRioControls.JaltaRioMenuItem)
            Return
        End If
        If (connectionId = 20) Then
            Me.Text_Nota_Fiscal = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 21) Then
            Me.B_Gravar = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 22) Then
            Me.B_Limpar = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
