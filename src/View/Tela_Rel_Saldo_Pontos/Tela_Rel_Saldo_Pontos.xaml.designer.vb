Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Markup

Namespace View.Tela_Rel_Saldo_Pontos
'''<summary>
'''Tela_Rel_Saldo_Pontos
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class Tela_Rel_Saldo_Pontos
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents Tela_Raiz As JaltaRioControls.Tela_Raiz

    Friend WithEvents Tela_Em_Si As JaltaRioControls.Tela_Em_Si

    Friend WithEvents Cabecalho As JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Busca_Filial_Filtro As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Filial_Filtro As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Check_Mostrar_Clientes_Inativos As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Combo_Ordem As JaltaRioControls.JaltaRioComboBox

    Friend WithEvents BImprimir As JaltaRioControls.JaltaRioButton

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
        Dim resourceLocater As System.Uri = New System.Uri("/S9_Telas;component/relatorios/outros/fidelidade/relatorio%20saldo%20de%20pontos/tela_rel_saldo_pontos.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            AddHandler CType(target,Global.S9_Classes.Relatorios_Fidelidade.ViewModel.Relatorio_Saldo_PontosViewModel).Ocorreu_Erro, New Global.JaltaRio_Funcoes.JaltaRio.ViewModel.AsyncViewModel.Ocorreu_ErroEventHandler(AddressOf Me.Ocorreu_Erro)
            AddHandler CType(target,Global.S9_Classes.Relatorios_Fidelidade.ViewModel.Relatorio_Saldo_PontosViewModel).Pesquisar_Concluido, New Global.S9_Classes.RelatorioViewModel(Of Object).Pesquisar_ConcluidoEventHandler(AddressOf Me.Imprimir_Relatorio)
            Return
        End If
        If (connectionId = 2) Then
            Me.Tela_Raiz = CType(target,JaltaRioControls.Tela_Raiz)
            Return
        End If
        If (connectionId = 3) Then
            Me.Tela_Em_Si = CType(target,JaltaRioControls.Tela_Em_Si)
            Return
        End If
        If (connectionId = 4) Then
            Me.Cabecalho = CType(target,JaltaRioControls.JaltaRioCabecalho)
            Return
        End If
        If (connectionId = 5) Then
            Me.Busca_Filial_Filtro = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.Nome_Filial_Filtro = CType(target,JaltaRioControls.JaltaRioTextBox)
            Return
        End If
        If (connectionId = 7) Then
            Me.Check_Mostrar_Clientes_Inativos = CType(target,JaltaRioControls.JaltaRioCheckBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.Combo_Ordem = CType(target,JaltaRioControls.JaltaRioComboBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.BImprimir = CType(target,JaltaRioControls.JaltaRioButton)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
End Namespace
