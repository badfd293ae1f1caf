<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ProductFractionView
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents UC_ProdServ_Fracionamento As Global.S9_Telas.ProductFractionView

    Friend WithEvents MoveTransform As System.Windows.Media.TranslateTransform

    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid

    Friend WithEvents Tela_em_Si As System.Windows.Controls.Grid

    Friend WithEvents Borda_Titulo_Fracionamento As System.Windows.Controls.Border

    Friend WithEvents B_Ajuda_Fracionamento As System.Windows.Controls.ContentControl

    Friend WithEvents Grid_Conteudo As System.Windows.Controls.Grid

    Friend WithEvents Fracionar_Permitido As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Frac As System.Windows.Controls.Grid

    Friend WithEvents Check_Permitir_Frac_Sem_Estoque As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents ListBox_Fracionados As JaltaRioControls.JaltaRioListBox

    Friend WithEvents Button_Adiciona_Fracionado As JaltaRioControls.JaltaRioButton

    Friend WithEvents Button_Edita_Fracionado As JaltaRioControls.JaltaRioButton

    Friend WithEvents Button_Remove_Fracionado As JaltaRioControls.JaltaRioButton

    Friend WithEvents PostIT_Concluida As System.Windows.Controls.ContentControl

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/cadastros/produtos%20servicos/uc_prodserv_fracionamento.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.UC_ProdServ_Fracionamento = CType(target, Global.S9_Telas.ProductFractionView)
            Return
        End If
        If (connectionId = 2) Then
            Me.MoveTransform = CType(target, System.Windows.Media.TranslateTransform)
            Return
        End If
        If (connectionId = 3) Then
            Me.Tela_Raiz = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 4) Then
            Me.Tela_em_Si = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 5) Then
            Me.Borda_Titulo_Fracionamento = CType(target, System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 6) Then
            Me.B_Ajuda_Fracionamento = CType(target, System.Windows.Controls.ContentControl)
            Return
        End If
        If (connectionId = 7) Then
            Me.Grid_Conteudo = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 8) Then
            Me.Fracionar_Permitido = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.Grid_Frac = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 10) Then
            Me.Check_Permitir_Frac_Sem_Estoque = CType(target, JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 11) Then
            Me.ListBox_Fracionados = CType(target, JaltaRioControls.JaltaRioListBox)
            Return
        End If
        If (connectionId = 12) Then
            Me.Button_Adiciona_Fracionado = CType(target, JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 13) Then
            Me.Button_Edita_Fracionado = CType(target, JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 14) Then
            Me.Button_Remove_Fracionado = CType(target, JaltaRioControls.JaltaRioButton)
            Return
        End If
        If (connectionId = 15) Then
            Me.PostIT_Concluida = CType(target, System.Windows.Controls.ContentControl)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
