Option Strict On
Option Explicit On


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class CustodyDiscountControl
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''UC_Desconto_Custodia_v2 Control.
    '''</summary>
    Friend WithEvents UC_Desconto_Custodia_v2 As S9_Telas.CustodyDiscountControl
    
    '''<summary>
    '''Grid_Raiz_Renegociacao Name Field.
    '''</summary>
    Friend WithEvents Grid_Raiz_Renegociacao As System.Windows.Controls.Grid
    
    '''<summary>
    '''Grid_Tela_Em_Si_Renegociacao Name Field.
    '''</summary>
    Friend WithEvents Grid_Tela_Em_Si_Renegociacao As System.Windows.Controls.Grid
    
    '''<summary>
    '''Texto_Cabecalho_Rec Name Field.
    '''</summary>
    Friend WithEvents Texto_Cabecalho_Rec As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''B_Ajuda_Desconto_Custodia Name Field.
    '''</summary>
    Friend WithEvents B_Ajuda_Desconto_Custodia As System.Windows.Controls.ContentControl
    
    '''<summary>
    '''B_Ajuda_Desconto_Cheques Name Field.
    '''</summary>
    Friend WithEvents B_Ajuda_Desconto_Cheques As System.Windows.Controls.ContentControl
    
    '''<summary>
    '''Titulo_Contas Name Field.
    '''</summary>
    Friend WithEvents Titulo_Contas As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Nome_Contas Name Field.
    '''</summary>
    Friend WithEvents Nome_Contas As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Nome_Tarifas Name Field.
    '''</summary>
    Friend WithEvents Nome_Tarifas As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Nome_Valor_Final Name Field.
    '''</summary>
    Friend WithEvents Nome_Valor_Final As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Desconto_Percentual_Cheque Name Field.
    '''</summary>
    Friend WithEvents Desconto_Percentual_Cheque As JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Desconto_Valor_Cheque Name Field.
    '''</summary>
    Friend WithEvents Desconto_Valor_Cheque As JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Valor_Total_Descontado Name Field.
    '''</summary>
    Friend WithEvents Valor_Total_Descontado As JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Grid_Cliente Name Field.
    '''</summary>
    Friend WithEvents Grid_Cliente As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Cliente_Busca Name Field.
    '''</summary>
    Friend WithEvents Cliente_Busca As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Cliente_Nome Name Field.
    '''</summary>
    Friend WithEvents Cliente_Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Grid_PlanoContas3 Name Field.
    '''</summary>
    Friend WithEvents Grid_PlanoContas3 As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Plano3_Busca Name Field.
    '''</summary>
    Friend WithEvents Plano3_Busca As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Plano3_Nome Name Field.
    '''</summary>
    Friend WithEvents Plano3_Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''B_Ajuda_Historico Name Field.
    '''</summary>
    Friend WithEvents B_Ajuda_Historico As System.Windows.Controls.ContentControl
    
    '''<summary>
    '''TextBox_Historico Name Field.
    '''</summary>
    Friend WithEvents TextBox_Historico As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Label_Data_Troca Name Field.
    '''</summary>
    Friend WithEvents Label_Data_Troca As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Data_Troca Name Field.
    '''</summary>
    Friend WithEvents Data_Troca As JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Grid_Caixa Name Field.
    '''</summary>
    Friend WithEvents Grid_Caixa As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Caixa_Busca Name Field.
    '''</summary>
    Friend WithEvents Caixa_Busca As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Caixa_Nome Name Field.
    '''</summary>
    Friend WithEvents Caixa_Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Grid_Conta_Bancaria Name Field.
    '''</summary>
    Friend WithEvents Grid_Conta_Bancaria As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Conta_Bancaria_Busca Name Field.
    '''</summary>
    Friend WithEvents Conta_Bancaria_Busca As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Conta_Bancaria_Nome Name Field.
    '''</summary>
    Friend WithEvents Conta_Bancaria_Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''B_Confirmar_Renegociacao Name Field.
    '''</summary>
    Friend WithEvents B_Confirmar_Renegociacao As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''B_Volta_Busca Name Field.
    '''</summary>
    Friend WithEvents B_Volta_Busca As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''B_Cancelar_Renegociacao Name Field.
    '''</summary>
    Friend WithEvents B_Cancelar_Renegociacao As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''B_Minha_Lista Name Field.
    '''</summary>
    Friend WithEvents B_Minha_Lista As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Seta Name Field.
    '''</summary>
    Friend WithEvents Seta As System.Windows.Shapes.Path
    
    '''<summary>
    '''Grid_Minha_Lista Name Field.
    '''</summary>
    Friend WithEvents Grid_Minha_Lista As System.Windows.Controls.Grid
    
    '''<summary>
    '''Conteudo_Em_Si_Simulador Name Field.
    '''</summary>
    Friend WithEvents Conteudo_Em_Si_Simulador As System.Windows.Controls.Grid
    
    '''<summary>
    '''Simular Name Field.
    '''</summary>
    Friend WithEvents Simular As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Refazer Name Field.
    '''</summary>
    Friend WithEvents Refazer As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Usar_Resultado Name Field.
    '''</summary>
    Friend WithEvents Usar_Resultado As JaltaRioControls.JaltaRioButton
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/financeiro/cheques%20e%20duplicatas/desconto%20de%20duplicatas"& _ 
                "%20e%20cheques/uc_desconto_custodia_v2.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\Financeiro\Cheques e Duplicatas\Desconto de Duplicatas e Cheques\UC_Desconto_Custodia_v2.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.UC_Desconto_Custodia_v2 = CType(target,S9_Telas.CustodyDiscountControl)
            Return
        End If
        If (connectionId = 2) Then
            Me.Grid_Raiz_Renegociacao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Grid_Tela_Em_Si_Renegociacao = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 4) Then
            Me.Texto_Cabecalho_Rec = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 5) Then
            Me.B_Ajuda_Desconto_Custodia = CType(target,System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 6) Then
            Me.B_Ajuda_Desconto_Cheques = CType(target,System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 7) Then
            Me.Titulo_Contas = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 8) Then
            Me.Nome_Contas = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 9) Then
            Me.Nome_Tarifas = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 10) Then
            Me.Nome_Valor_Final = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 11) Then
            Me.Desconto_Percentual_Cheque = CType(target,JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 12) Then
            Me.Desconto_Valor_Cheque = CType(target,JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 13) Then
            Me.Valor_Total_Descontado = CType(target,JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 14) Then
            Me.Grid_Cliente = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 15) Then
            Me.Cliente_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.Cliente_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 17) Then
            Me.Grid_PlanoContas3 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 18) Then
            Me.Plano3_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 19) Then
            Me.Plano3_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 20) Then
            Me.B_Ajuda_Historico = CType(target,System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 21) Then
            Me.TextBox_Historico = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 22) Then
            Me.Label_Data_Troca = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 23) Then
            Me.Data_Troca = CType(target,JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 24) Then
            Me.Grid_Caixa = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 25) Then
            Me.Caixa_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 26) Then
            Me.Caixa_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 27) Then
            Me.Grid_Conta_Bancaria = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 28) Then
            Me.Conta_Bancaria_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 29) Then
            Me.Conta_Bancaria_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 30) Then
            Me.B_Confirmar_Renegociacao = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 31) Then
            Me.B_Volta_Busca = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 32) Then
            Me.B_Cancelar_Renegociacao = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 33) Then
            Me.B_Minha_Lista = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 34) Then
            Me.Seta = CType(target,System.Windows.Shapes.Path)
            Return
        End If
        If (connectionId = 35) Then
            Me.Grid_Minha_Lista = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 36) Then
            Me.Conteudo_Em_Si_Simulador = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 37) Then
            Me.Simular = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 38) Then
            Me.Refazer = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 39) Then
            Me.Usar_Resultado = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
