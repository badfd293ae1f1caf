' Summary panel of the tax-class configuration screen. When it is given its parent screen, it also
' stores that screen's controller, so the two fields are always set together.
Partial Public Class UC_Classes_Impostos_Resumo
#Region "Variáveis internas"
    Private _Tela_Pai As Tela_Configurar_Classes_Impostos
    Private _Controlador As S9_Classes.Classe_Classe_Imposto
#End Region

#Region "Construtores"
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

#Region "Componentes visuais"
    Public Property Tela_Pai As Tela_Configurar_Classes_Impostos
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Configurar_Classes_Impostos)
            _Tela_Pai = value
            ' Reads value.Controlador, so assigning Nothing throws. The reference is taken at
            ' assignment, so a later change to the parent's Controlador is not reflected here
            ' until Tela_Pai is set again.
            _Controlador = _Tela_Pai.Controlador
        End Set
    End Property

#End Region
#Region "events"
    Private Sub TextBlock_ToolTipOpening(sender As Object, e As System.Windows.Controls.ToolTipEventArgs)

    End Sub
#End Region
End Class
