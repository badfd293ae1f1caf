''' <summary>
''' Namespace and name must match x:Class, or the generated layout code won't join this class.
''' </summary>
Public Class Ajuda_Passo_Carta_Margem_Superior
#Region "Construtor"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#End Region

End Class
