Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.TextFormatting
Imports System.Windows.Shell


Partial Public Class Tela_Conta_Caderno_Fecha_Conta_Configuracoes
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents Tela_Raiz_Fecha_Contas_Caderno As System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si_Fecha_Contas_Caderno As System.Windows.Controls.Grid

    Friend WithEvents Grid_Conteudo_Config As System.Windows.Controls.Grid

    Friend WithEvents Plano_Contas3_Busca As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Plano_Contas3_Nome As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Operacao_Saida_Busca As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Operacao_Saida_Nome As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Combo_Tabela_Preco_Padrao As JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Combo_Parcelamento_Padrao As JaltaRioControls.JaltaRioComboBox

    Friend WithEvents RadioButton_Conta_Cadastro_Cliente As JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents RadioButton_Usar_Esta_Conta As JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Busca_Conta_Bancaria As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Resultado_Busca_Conta_Bancaria As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents B_Gravar_Configuracao As JaltaRioControls.JaltaRioButton_Gravar

    Friend WithEvents B_Voltar As JaltaRioControls.JaltaRioButton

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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/financeiro/contas%20caderno/tela_conta_caderno_fecha_conta_" & _
                "configuracoes.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Tela_Raiz_Fecha_Contas_Caderno = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si_Fecha_Contas_Caderno = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Grid_Conteudo_Config = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 4) Then
            Me.Plano_Contas3_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.Plano_Contas3_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.Operacao_Saida_Busca = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Operacao_Saida_Nome = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.Combo_Tabela_Preco_Padrao = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.Combo_Parcelamento_Padrao = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 10) Then
            Me.RadioButton_Conta_Cadastro_Cliente = CType(target,JaltaRioControls.JaltaRioRadioButton)
            Return
        End If
        If (connectionId = 11) Then
            Me.RadioButton_Usar_Esta_Conta = CType(target,JaltaRioControls.JaltaRioRadioButton)
            Return
        End If
        If (connectionId = 12) Then
            Me.Busca_Conta_Bancaria = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 13) Then
            Me.Resultado_Busca_Conta_Bancaria = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.B_Gravar_Configuracao = CType(target,JaltaRioControls.JaltaRioButton_Gravar)
            Return
        End If
        If (connectionId = 15) Then
            Me.B_Voltar = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
