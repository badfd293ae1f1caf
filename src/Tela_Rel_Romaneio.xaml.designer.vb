<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class NotifyingScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''Tela_Rel_Romaneio Control.
    '''</summary>
    Friend WithEvents Tela_Rel_Romaneio As S9_Telas.NotifyingScreen
    
    '''<summary>
    '''Tela_Raiz Control.
    '''</summary>
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si Control.
    '''</summary>
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    '''<summary>
    '''Botoes_Controle_Tela Control.
    '''</summary>
    Friend WithEvents Botoes_Controle_Tela As JaltaRioControls.JaltaRioCabecalho
    
    '''<summary>
    '''Text_Filial Control.
    '''</summary>
    Friend WithEvents Text_Filial As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Text_Frete Control.
    '''</summary>
    Friend WithEvents Text_Frete As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Text_Vendedor Control.
    '''</summary>
    Friend WithEvents Text_Vendedor As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''cbo_Data Control.
    '''</summary>
    Friend WithEvents cbo_Data As JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Label3 Control.
    '''</summary>
    Friend WithEvents Label3 As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Dtp_Data Control.
    '''</summary>
    Friend WithEvents Dtp_Data As JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Label4 Control.
    '''</summary>
    Friend WithEvents Label4 As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Dtp_Ate Control.
    '''</summary>
    Friend WithEvents Dtp_Ate As JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''cbo_Agrupar Control.
    '''</summary>
    Friend WithEvents cbo_Agrupar As JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''cbo_Ordem Control.
    '''</summary>
    Friend WithEvents cbo_Ordem As JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''cbo_Layout Control.
    '''</summary>
    Friend WithEvents cbo_Layout As JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Chk_Intervalo Control.
    '''</summary>
    Friend WithEvents Chk_Intervalo As JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Seq_Ini Control.
    '''</summary>
    Friend WithEvents Seq_Ini As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Seq_Inicial Control.
    '''</summary>
    Friend WithEvents Text_Seq_Inicial As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Seq_Fim Control.
    '''</summary>
    Friend WithEvents Seq_Fim As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Seq_Final Control.
    '''</summary>
    Friend WithEvents Text_Seq_Final As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''btnImprimir Control.
    '''</summary>
    Friend WithEvents btnImprimir As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''btnVoltar Control.
    '''</summary>
    Friend WithEvents btnVoltar As JaltaRioControls.JaltaRioButton
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/relatorios/movimento/romaneio/tela_rel_romaneio.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela_Rel_Romaneio = CType(target,S9_Telas.NotifyingScreen)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Raiz = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Tela_Em_Si = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 4) Then
            Me.Botoes_Controle_Tela = CType(target,JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 5) Then
            Me.Text_Filial = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.Text_Frete = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Text_Vendedor = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.cbo_Data = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.Label3 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 10) Then
            Me.Dtp_Data = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 11) Then
            Me.Label4 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 12) Then
            Me.Dtp_Ate = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 13) Then
            Me.cbo_Agrupar = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.cbo_Ordem = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 15) Then
            Me.cbo_Layout = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.Chk_Intervalo = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 17) Then
            Me.Seq_Ini = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 18) Then
            Me.Text_Seq_Inicial = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 19) Then
            Me.Seq_Fim = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 20) Then
            Me.Text_Seq_Final = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 21) Then
            Me.btnImprimir = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 22) Then
            Me.btnVoltar = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
