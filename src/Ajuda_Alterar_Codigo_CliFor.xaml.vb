Partial Public Class Ajuda_Alterar_Codigo_CliFor

    ''' <summary>
    ''' Help popup whose content and behaviour come from its XAML and JaltaRioPopup.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

End Class
