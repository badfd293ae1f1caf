''' <summary>
''' Help pop-up for general margins; only loads its markup.
''' </summary>
Public Class Ajuda_Geral_Margens
    Public Sub New()

        ' Esta chamada é necessária pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

End Class
