Partial Public Class UC_Caixa_Movimento_Cartao_Credito_v2
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Name_Valor_Atual As Global.JaltaRioControls.JaltaRioTextBlockNumerico

    Friend WithEvents Texto_Cartao_Credito_Valor As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Adic_Cartao_Credito_Valor As Global.JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents B_Adic_Cartao_Credito_Valor As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Ret_Cartao_Credito_Valor As Global.JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents B_Ret_Cartao_Credito_Valor As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Valor_Retirar As Global.JaltaRioControls.JaltaRioTextBlockNumerico

    Friend WithEvents Seta_Aumentou_Caixa As Global.System.Windows.Controls.Border

    Friend WithEvents Seta_Diminuiu_Caixa As Global.System.Windows.Controls.Border

    Friend WithEvents Largura_Coluna_Direita As Global.System.Windows.Controls.Grid

    Friend WithEvents Filial_Cartao_Credito As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Name_Filial As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Caixa_Cartao_Credito As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Name_Caixa As Global.JaltaRioControls.JaltaRioTextBox

    Private _contentLoaded As Boolean

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/financeiro/caixa/movimenta%c3%a7%c3%a3o/uc_caixa_movimento_cart"& _ 
                "ao_credito_v2.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela_Raiz = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Name_Valor_Atual = CType(target,Global.JaltaRioControls.JaltaRioTextBlockNumerico)
            Return
        End If
        If (connectionId = 4) Then
            Me.Texto_Cartao_Credito_Valor = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 5) Then
            Me.Adic_Cartao_Credito_Valor = CType(target,Global.JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 6) Then
            Me.B_Adic_Cartao_Credito_Valor = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 7) Then
            Me.Ret_Cartao_Credito_Valor = CType(target,Global.JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 8) Then
            Me.B_Ret_Cartao_Credito_Valor = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 9) Then
            Me.Valor_Retirar = CType(target,Global.JaltaRioControls.JaltaRioTextBlockNumerico)
            Return
        End If
        If (connectionId = 10) Then
            Me.Seta_Aumentou_Caixa = CType(target,Global.System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 11) Then
            Me.Seta_Diminuiu_Caixa = CType(target,Global.System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 12) Then
            Me.Largura_Coluna_Direita = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 13) Then
            Me.Filial_Cartao_Credito = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.Name_Filial = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 15) Then
            Me.Caixa_Cartao_Credito = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.Name_Caixa = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
