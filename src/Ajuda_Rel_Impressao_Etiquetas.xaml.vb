''' <summary>
''' Help popup for label printing; its text is declared in XAML.
''' </summary>
Public Class Ajuda_Rel_Impressao_Etiquetas
    Inherits JaltaRioControls.JaltaRioPopup

    Sub New()

        ' Essa chamada é necessária ao Designer.
        InitializeComponent()

    End Sub

End Class
