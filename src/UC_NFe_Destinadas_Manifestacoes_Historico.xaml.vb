''' <summary>
''' User control whose constructor only loads the layout defined in XAML.
''' </summary>
Public Class UC_NFe_Destinadas_Manifestacoes_Historico

#Region "Construtores"

    Public Sub New()

        Me.InitializeComponent()

    End Sub

#End Region

End Class
