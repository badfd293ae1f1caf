<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class UC_Caixa_Movimento_Cheque_v2
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''Tela_Raiz name field.
    '''</summary>
    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si name field.
    '''</summary>
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Valor_Atual_Text name field.
    '''</summary>
    Friend WithEvents Valor_Atual_Text As Global.JaltaRioControls.JaltaRioTextBlockNumerico
    
    '''<summary>
    '''Texto_Adic_Cheque_Valor name field.
    '''</summary>
    Friend WithEvents Texto_Adic_Cheque_Valor As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Adic_Cheque_Valor name field.
    '''</summary>
    Friend WithEvents Adic_Cheque_Valor As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''B_Adic_Cheque_Valor name field.
    '''</summary>
    Friend WithEvents B_Adic_Cheque_Valor As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Ret_Cheque_Valor name field.
    '''</summary>
    Friend WithEvents Ret_Cheque_Valor As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''B_Ret_Cheque_Valor name field.
    '''</summary>
    Friend WithEvents B_Ret_Cheque_Valor As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Valor_Apos_Movimento name field.
    '''</summary>
    Friend WithEvents Valor_Apos_Movimento As Global.JaltaRioControls.JaltaRioTextBlockNumerico
    
    '''<summary>
    '''Seta_Aumentou_Caixa_Cheque name field.
    '''</summary>
    Friend WithEvents Seta_Aumentou_Caixa_Cheque As Global.System.Windows.Controls.Border
    
    '''<summary>
    '''Seta_Diminuiu_Caixa_Cheque name field.
    '''</summary>
    Friend WithEvents Seta_Diminuiu_Caixa_Cheque As Global.System.Windows.Controls.Border
    
    '''<summary>
    '''Largura_Coluna_Direita name field.
    '''</summary>
    Friend WithEvents Largura_Coluna_Direita As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Combo_Opcao_Retirada name field.
    '''</summary>
    Friend WithEvents Combo_Opcao_Retirada As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Grid_Transf_Conta_Banc name field.
    '''</summary>
    Friend WithEvents Grid_Transf_Conta_Banc As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Conta_Aba_Cheque name field.
    '''</summary>
    Friend WithEvents Conta_Aba_Cheque As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Valor_Conta_Aba_Cheque name field.
    '''</summary>
    Friend WithEvents Valor_Conta_Aba_Cheque As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Consolidado_Cheque name field.
    '''</summary>
    Friend WithEvents Consolidado_Cheque As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Grid_Transf_Outro_Caixa name field.
    '''</summary>
    Friend WithEvents Grid_Transf_Outro_Caixa As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Filial_Aba_Cheque name field.
    '''</summary>
    Friend WithEvents Filial_Aba_Cheque As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Valor_Filial_Cheque name field.
    '''</summary>
    Friend WithEvents Valor_Filial_Cheque As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Caixa_Aba_Cheque name field.
    '''</summary>
    Friend WithEvents Caixa_Aba_Cheque As Global.JaltaRioControls.JaltaRioTextBox
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/financeiro/caixa/movimenta%c3%a7%c3%a3o/uc_caixa_movimento_cheq"& _ 
                "ue_v2.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\Financeiro\Caixa\Movimentação\UC_Caixa_Movimento_Cheque_v2.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela_Raiz = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Valor_Atual_Text = CType(target,Global.JaltaRioControls.JaltaRioTextBlockNumerico)
            Return
        End If
        If (connectionId = 4) Then
            Me.Texto_Adic_Cheque_Valor = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 5) Then
            Me.Adic_Cheque_Valor = CType(target,Global.JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 6) Then
            Me.B_Adic_Cheque_Valor = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 7) Then
            Me.Ret_Cheque_Valor = CType(target,Global.JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 8) Then
            Me.B_Ret_Cheque_Valor = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 9) Then
            Me.Valor_Apos_Movimento = CType(target,Global.JaltaRioControls.JaltaRioTextBlockNumerico)
            Return
        End If
        If (connectionId = 10) Then
            Me.Seta_Aumentou_Caixa_Cheque = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 11) Then
            Me.Seta_Diminuiu_Caixa_Cheque = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 12) Then
            Me.Largura_Coluna_Direita = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 13) Then
            Me.Combo_Opcao_Retirada = CType(target,Global.JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.Grid_Transf_Conta_Banc = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 15) Then
            Me.Conta_Aba_Cheque = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.Valor_Conta_Aba_Cheque = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 17) Then
            Me.Consolidado_Cheque = CType(target,Global.JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 18) Then
            Me.Grid_Transf_Outro_Caixa = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 19) Then
            Me.Filial_Aba_Cheque = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 20) Then
            Me.Valor_Filial_Cheque = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 21) Then
            Me.Caixa_Aba_Cheque = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
