''' <summary>
''' Name must match the XAML x:Class; the XAML root supplies the popup base type.
''' </summary>
Public Class Ajuda_Passo_Carta_Formatacao
#Region "Construtor"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#End Region

End Class
