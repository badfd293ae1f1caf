<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UC_Enviar_Email
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Texto_Cabecalho As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Bordar_Fundo As Global.System.Windows.Controls.Border

    Friend WithEvents Grid_Conteudo As Global.System.Windows.Controls.Grid

    Friend WithEvents Combo_Layout_Ticket As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Combo_Config_Layout As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents B_Adicionar_Layout_Email As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Combo_Config_Email As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents B_Adicionar_Servidor As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Text_Emails As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents B_Abre_Contatos As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Enviar As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Voltar As Global.JaltaRioControls.JaltaRioButton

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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/outros/envio%20de%20email/uc_enviar_email.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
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
            Me.Texto_Cabecalho = CType(target,Global.System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 4) Then
            Me.Bordar_Fundo = CType(target,Global.System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 5) Then
            Me.Grid_Conteudo = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 6) Then
            Me.Combo_Layout_Ticket = CType(target,Global.JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Combo_Config_Layout = CType(target,Global.JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.B_Adicionar_Layout_Email = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 9) Then
            Me.Combo_Config_Email = CType(target,Global.JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 10) Then
            Me.B_Adicionar_Servidor = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 11) Then
            Me.Text_Emails = CType(target,Global.JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 12) Then
            Me.B_Abre_Contatos = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 13) Then
            Me.B_Enviar = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 14) Then
            Me.B_Voltar = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
