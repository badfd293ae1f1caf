Option Strict Off
Option Explicit On

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UC_Classes_Impostos_Imposto_PIS_COFINS
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents MoveTransform As System.Windows.Media.TranslateTransform

    Friend WithEvents Tela_Em_Si_PIS_COFINS As System.Windows.Controls.Grid

    Friend WithEvents Texto_Ajuda As System.Windows.Controls.StackPanel

    Friend WithEvents Grid_CST As System.Windows.Controls.Grid

    Friend WithEvents ComboBox_CST_PIS As JaltaRioControls.JaltaRioComboBox

    Friend WithEvents ComboBox_Nat_Base_Calc_Credito As JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Base_PIS_COFINS_Tabela_Preco As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents B_Ajuda_Tabela_PIS_COFINS As System.Windows.Controls.ContentControl

    Friend WithEvents JaltaRioComboBox_Tabela_Preco As JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Grid_PIS_COFINS As System.Windows.Controls.Grid

    Friend WithEvents Resumo_PIS_Normal As System.Windows.Controls.StackPanel

    Friend WithEvents Resumo_PIS_Subst As System.Windows.Controls.StackPanel

    Friend WithEvents Grid_PIS_Normal As System.Windows.Controls.Grid

    Friend WithEvents Calcula_PIS_Normal As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents PIS_Normal_Conteudo As System.Windows.Controls.ScrollViewer

    Friend WithEvents Base_Calculo_Normal As System.Windows.Controls.Grid

    Friend WithEvents Base_Norm_Soma_Frete As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Base_Norm_Soma_Desp_Acess As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Base_Norm_Soma_IPI As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Percentual_Norm As JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents Grid_PIS_Substituicao As System.Windows.Controls.Grid

    Friend WithEvents Calcula_PIS_Substituicao As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents PIS_Substituicao_Conteudo As System.Windows.Controls.ScrollViewer

    Friend WithEvents Base_Calculo_Subst As System.Windows.Controls.Grid

    Friend WithEvents Base_Subs_Soma_Frete As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Base_Subst_Soma_Desp_Acess As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Base_Subst_Retencao As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Percentual_Subst As JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents Resumo_COFINS_Normal As System.Windows.Controls.StackPanel

    Friend WithEvents Resumo_COFINS_Subst As System.Windows.Controls.StackPanel

    Friend WithEvents Grid_COFINS_Normal As System.Windows.Controls.Grid

    Friend WithEvents Calcula_COFINS_Normal As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents COFINS_Normal_Conteudo As System.Windows.Controls.ScrollViewer

    Friend WithEvents Percentual_Norm_COFINS As JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents Grid_COFINS_Substituicao As System.Windows.Controls.Grid

    Friend WithEvents Calcula_COFINS_Substituicao As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents COFINS_Substituicao_Conteudo As System.Windows.Controls.ScrollViewer

    Friend WithEvents Percentual_Subst_COFINS As JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents Tela_Desabilitada_PIS_COFINS As DisabledScreen

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/cadastros/impostos/etapas/impostos/uc_classes_impostos_imposto_pis_" & _
                "cofins.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"), _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"), _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")> _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.MoveTransform = CType(target, System.Windows.Media.TranslateTransform)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si_PIS_COFINS = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Texto_Ajuda = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 4) Then
            Me.Grid_CST = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 5) Then
            Me.ComboBox_CST_PIS = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.ComboBox_Nat_Base_Calc_Credito = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Base_PIS_COFINS_Tabela_Preco = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.B_Ajuda_Tabela_PIS_COFINS = CType(target, System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 9) Then
            Me.JaltaRioComboBox_Tabela_Preco = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 10) Then
            Me.Grid_PIS_COFINS = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 11) Then
            Me.Resumo_PIS_Normal = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 12) Then
            Me.Resumo_PIS_Subst = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 13) Then
            Me.Grid_PIS_Normal = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 14) Then
            Me.Calcula_PIS_Normal = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 15) Then
            Me.PIS_Normal_Conteudo = CType(target, System.Windows.Controls.ScrollViewer)
            Return
        End If
        If (connectionId = 16) Then
            Me.Base_Calculo_Normal = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 17) Then
            Me.Base_Norm_Soma_Frete = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 18) Then
            Me.Base_Norm_Soma_Desp_Acess = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 19) Then
            Me.Base_Norm_Soma_IPI = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 20) Then
            Me.Percentual_Norm = CType(target, JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 21) Then
            Me.Grid_PIS_Substituicao = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 22) Then
            Me.Calcula_PIS_Substituicao = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 23) Then
            Me.PIS_Substituicao_Conteudo = CType(target, System.Windows.Controls.ScrollViewer)
            Return
        End If
        If (connectionId = 24) Then
            Me.Base_Calculo_Subst = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 25) Then
            Me.Base_Subs_Soma_Frete = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 26) Then
            Me.Base_Subst_Soma_Desp_Acess = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 27) Then
            Me.Base_Subst_Retencao = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 28) Then
            Me.Percentual_Subst = CType(target, JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 29) Then
            Me.Resumo_COFINS_Normal = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 30) Then
            Me.Resumo_COFINS_Subst = CType(target, System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 31) Then
            Me.Grid_COFINS_Normal = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 32) Then
            Me.Calcula_COFINS_Normal = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 33) Then
            Me.COFINS_Normal_Conteudo = CType(target, System.Windows.Controls.ScrollViewer)
            Return
        End If
        If (connectionId = 34) Then
            Me.Percentual_Norm_COFINS = CType(target, JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 35) Then
            Me.Grid_COFINS_Substituicao = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 36) Then
            Me.Calcula_COFINS_Substituicao = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 37) Then
            Me.COFINS_Substituicao_Conteudo = CType(target, System.Windows.Controls.ScrollViewer)
            Return
        End If
        If (connectionId = 38) Then
            Me.Percentual_Subst_COFINS = CType(target, JaltaRioControls.JaltaRioTextBoxNumerico)
            Return
        End If
        If (connectionId = 39) Then
            Me.Tela_Desabilitada_PIS_COFINS = CType(target, DisabledScreen)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
