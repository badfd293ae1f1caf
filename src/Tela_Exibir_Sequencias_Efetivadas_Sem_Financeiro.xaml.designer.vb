<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Tela_Exibir_Sequencias_Efetivadas_Sem_Financeiro
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Lista_Sequencias As Global.JaltaRioControls.JaltaRioListBox

    Friend WithEvents B_Copiar_Area_Transferencia As Global.JaltaRioControls.JaltaRioButton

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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/outros/correcao%20de%20erros/movimentacoes%20efetivadas%20sem" & _ 
                "%20financeiro/tela_exibir_sequencias_efetivadas_sem_financeiro.xaml", System.UriKind.Relative)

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
            Me.Tela_em_Si = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.Botoes_Controle_Tela = CType(target,Global.JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 4) Then
            Me.Lista_Sequencias = CType(target,Global.JaltaRioControls.JaltaRioListBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.B_Copiar_Area_Transferencia = CType(target,Global.JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
