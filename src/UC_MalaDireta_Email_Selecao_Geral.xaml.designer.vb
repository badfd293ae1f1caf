<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UC_MalaDireta_Email_Selecao_Geral
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''Tela Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Tela As S9_Telas.UC_MalaDireta_Email_Selecao_Geral
    
    '''<summary>
    '''Tela_em_Si Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Tela_em_Si As System.Windows.Controls.Grid
    
    '''<summary>
    '''Borda_Titulo Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Borda_Titulo As System.Windows.Controls.Border
    
    '''<summary>
    '''Grid_Conteudo Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Conteudo As System.Windows.Controls.Grid
    
    '''<summary>
    '''Grid_Tipo Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Tipo As System.Windows.Controls.Grid
    
    '''<summary>
    '''Tipo Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Tipo As JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Grid_Ativo_Inativo Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Ativo_Inativo As System.Windows.Controls.Grid
    
    '''<summary>
    '''Ativo_Inativo Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Ativo_Inativo As JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Grid_Filtros_Basicos Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Filtros_Basicos As System.Windows.Controls.Grid
    
    '''<summary>
    '''B_Ajuda_Filtros_Basicos Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents B_Ajuda_Filtros_Basicos As System.Windows.Controls.ContentControl
    
    '''<summary>
    '''Grid_Filial Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Filial As System.Windows.Controls.Grid
    
    '''<summary>
    '''Filial Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Filial As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Nome_Filial Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Nome_Filial As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Grid_Interesse Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Interesse As System.Windows.Controls.Grid
    
    '''<summary>
    '''Interesse Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Interesse As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Nome_Interesse Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Nome_Interesse As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Grid_Cidade_UF Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Cidade_UF As System.Windows.Controls.Grid
    
    '''<summary>
    '''Cidade Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Cidade As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Estado Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Estado As JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Grid_Fis_Jur Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Fis_Jur As System.Windows.Controls.Grid
    
    '''<summary>
    '''Fis_Jur Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Fis_Jur As JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Grd_Filtros_Avancados Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grd_Filtros_Avancados As System.Windows.Controls.Grid
    
    '''<summary>
    '''B_Ajuda_Filtros_Avancados Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents B_Ajuda_Filtros_Avancados As System.Windows.Controls.ContentControl
    
    '''<summary>
    '''Grid_Classe_Cli Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Classe_Cli As System.Windows.Controls.Grid
    
    '''<summary>
    '''Classe_Cli Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Classe_Cli As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Nome_Classe_Cli Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Nome_Classe_Cli As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Vendedor Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Vendedor As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Nome_Vendedor Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Nome_Vendedor As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Somente_Cliente_Que_Autoriza_Marketing Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Somente_Cliente_Que_Autoriza_Marketing As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Clientes_Com_Pontos_Expirados Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Clientes_Com_Pontos_Expirados As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Possui_Contas_Receber Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Possui_Contas_Receber As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Contas_Receber_Vencimento Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Contas_Receber_Vencimento As System.Windows.Controls.Grid
    
    '''<summary>
    '''Venc_Inicio Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Venc_Inicio As JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Venc_Fim Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Venc_Fim As JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Grid_Config_Sel Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Grid_Config_Sel As System.Windows.Controls.Grid
    
    '''<summary>
    '''Excluir_Existentes Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Excluir_Existentes As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Colar_Area_Transf Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Colar_Area_Transf As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Colar_Area_Transf_Virgula Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents Colar_Area_Transf_Virgula As JaltaRioControls.JaltaRioCheckBox
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/cadastros/outros/maladireta%20email/mala%20direta%20selecao/uc_m"& _ 
                "aladireta_email_selecao_geral.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela = CType(target,S9_Telas.UC_MalaDireta_Email_Selecao_Geral)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_em_Si = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Borda_Titulo = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 4) Then
            Me.Grid_Conteudo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 5) Then
            Me.Grid_Tipo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 6) Then
            Me.Tipo = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Grid_Ativo_Inativo = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 8) Then
            Me.Ativo_Inativo = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.Grid_Filtros_Basicos = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 10) Then
            Me.B_Ajuda_Filtros_Basicos = CType(target,System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 11) Then
            Me.Grid_Filial = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 12) Then
            Me.Filial = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 13) Then
            Me.Nome_Filial = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.Grid_Interesse = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 15) Then
            Me.Interesse = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.Nome_Interesse = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 17) Then
            Me.Grid_Cidade_UF = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 18) Then
            Me.Cidade = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 19) Then
            Me.Estado = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 20) Then
            Me.Grid_Fis_Jur = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 21) Then
            Me.Fis_Jur = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 22) Then
            Me.Grd_Filtros_Avancados = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 23) Then
            Me.B_Ajuda_Filtros_Avancados = CType(target,System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 24) Then
            Me.Grid_Classe_Cli = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 25) Then
            Me.Classe_Cli = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 26) Then
            Me.Nome_Classe_Cli = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 27) Then
            Me.Vendedor = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 28) Then
            Me.Nome_Vendedor = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 29) Then
            Me.Somente_Cliente_Que_Autoriza_Marketing = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 30) Then
            Me.Clientes_Com_Pontos_Expirados = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 31) Then
            Me.Possui_Contas_Receber = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 32) Then
            Me.Contas_Receber_Vencimento = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 33) Then
            Me.Venc_Inicio = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 34) Then
            Me.Venc_Fim = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 35) Then
            Me.Grid_Config_Sel = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 36) Then
            Me.Excluir_Existentes = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 37) Then
            Me.Colar_Area_Transf = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 38) Then
            Me.Colar_Area_Transf_Virgula = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
