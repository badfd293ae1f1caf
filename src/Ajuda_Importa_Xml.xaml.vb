''' <summary>
''' Help popup shown next to its help button: Importar XML.
''' </summary>
Public Class Ajuda_Importa_Xml
    Sub New()

        InitializeComponent()

    End Sub

End Class
