Imports System
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports JaltaRioControls
Imports System.Windows.Interop
Imports System.Runtime.InteropServices

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Tela_Rel_OS_Tecnico
    Inherits JaltaRioTela_Acoplavel
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    Friend WithEvents Botoes_Controle_Tela As JaltaRioControls.JaltaRioCabecalho
    Friend WithEvents B_Ajuda_Os_Tecnico As System.Windows.Controls.ContentControl
    Friend WithEvents Text_Filial As JaltaRioControls.JaltaRioTextBox
    Friend WithEvents Text_Tecnico As JaltaRioControls.JaltaRioTextBox
    Friend WithEvents Text_Cliente As JaltaRioControls.JaltaRioTextBox
    Friend WithEvents Data_De As JaltaRioControls.JaltaRioDatePicker
    Friend WithEvents Data_Ate As JaltaRioControls.JaltaRioDatePicker
    Friend WithEvents Data_De_Conclusao As JaltaRioControls.JaltaRioDatePicker
    Friend WithEvents Data_Ate_Conclusao As JaltaRioControls.JaltaRioDatePicker
    Friend WithEvents cboSituacao As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents cbo_Fechadas As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents cbo_Importadas As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents cboTipo_Geral As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents cbo_Tipo_Geral As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents cbo_Tipo_OS As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents cbo_Layout As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents btnImprimir As JaltaRioControls.JaltaRioButton

    Private _contentLoaded As Boolean

    ''' <summary>
    ''' InitializeComponent
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = Nothing
        resourceLocater = New System.Uri("/S9_Telas;component/relatorios/movimento/os/tela_rel_os_tecnico.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' Connect
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect

        If (connectionId = 1) Then
            Me.Tela_Raiz = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Em_Si = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Botoes_Controle_Tela = CType(target, JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 4) Then
            Me.B_Ajuda_Os_Tecnico = CType(target, System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 5) Then
            Me.Text_Filial = CType(target, JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.Text_Tecnico = CType(target, JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Text_Cliente = CType(target, JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.Data_De = CType(target, JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 9) Then
            Me.Data_Ate = CType(target, JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 10) Then
            Me.Data_De_Conclusao = CType(target, JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 11) Then
            Me.Data_Ate_Conclusao = CType(target, JaltaRioControls.JaltaRioDatePicker)
            Return
        End If
        If (connectionId = 12) Then
            Me.cboSituacao = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 13) Then
            Me.cbo_Fechadas = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.cbo_Importadas = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 15) Then
            Me.cboTipo_Geral = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 16) Then
            Me.cbo_Tipo_Geral = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 17) Then
            Me.cbo_Tipo_OS = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 18) Then
            Me.cbo_Layout = CType(target, JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 19) Then
            Me.btnImprimir = CType(target, JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
