<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Tela_Rel_Compras_Fornecedor
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements Global.System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''Tela_Raiz name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Botoes_Controle_Tela name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho
    
    '''<summary>
    '''Text_Filial name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Filial As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Text_Fornecedor name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Fornecedor As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Dtp_Inicio name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Dtp_Inicio As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Dtp_Fim name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Dtp_Fim As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Check_Trocar name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Check_Trocar As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''cbo_Trocar name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbo_Trocar As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''cbo_Tipo_Rel name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbo_Tipo_Rel As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''cbo_Ordem name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbo_Ordem As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Text_Classe name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Classe As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Text_SubClasse name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_SubClasse As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Text_Grupo name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Grupo As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Text_Familia name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Familia As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Text_Fabricante name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Fabricante As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Detalhe_Pesquisa1 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Detalhe_Pesquisa1 As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Pesquisa1 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Pesquisa1 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Descricao_Autor2 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Descricao_Autor2 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Detalhe_Pesquisa2 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Detalhe_Pesquisa2 As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Pesquisa2 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Pesquisa2 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Descricao_Pesquisa2 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Descricao_Pesquisa2 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Detalhe_Pesquisa3 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Detalhe_Pesquisa3 As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Pesquisa3 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Text_Pesquisa3 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Descricao_Pesquisa3 name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents Descricao_Pesquisa3 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''btnImprimir name field.
    '''</summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btnImprimir As Global.JaltaRioControls.JaltaRioButton
    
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
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/S9_Telas;component/relatorios/movimento/compras%20por%20fornecedor/tela_rel_compr" &  _
                "as_fornecedor.xaml", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    '''<summary>
    '''Connect
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela_Raiz = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Botoes_Controle_Tela = CType(target,Global.JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 4) Then
            Me.Text_Filial = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.Text_Fornecedor = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.Dtp_Inicio = CType(target,Global.JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 7) Then
            Me.Dtp_Fim = CType(target,Global.JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 8) Then
            Me.Check_Trocar = CType(target,Global.JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.cbo_Trocar = CType(target,Global.JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 10) Then
            Me.cbo_Tipo_Rel = CType(target,Global.JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 11) Then
            Me.cbo_Ordem = CType(target,Global.JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 12) Then
            Me.Text_Classe = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 13) Then
            Me.Text_SubClasse = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.Text_Grupo = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 15) Then
            Me.Text_Familia = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.Text_Fabricante = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 17) Then
            Me.Detalhe_Pesquisa1 = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 18) Then
            Me.Text_Pesquisa1 = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 19) Then
            Me.Descricao_Autor2 = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 20) Then
            Me.Detalhe_Pesquisa2 = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 21) Then
            Me.Text_Pesquisa2 = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 22) Then
            Me.Descricao_Pesquisa2 = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 23) Then
            Me.Detalhe_Pesquisa3 = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 24) Then
            Me.Text_Pesquisa3 = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 25) Then
            Me.Descricao_Pesquisa3 = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 26) Then
            Me.btnImprimir = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
