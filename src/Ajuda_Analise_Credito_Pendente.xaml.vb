''' <summary>
''' Popup opened by the pending credit analysis screen's help button; the constructor only builds
''' its XAML-defined content.
''' </summary>
Public Class Ajuda_Analise_Credito_Pendente
    Inherits JaltaRioControls.JaltaRioPopup

    Public Sub New()
        Me.InitializeComponent()
    End Sub
End Class
