''' <summary>
''' Interaction logic for Ajuda_Passo_Email.xaml
''' </summary>
Partial Public Class Ajuda_Passo_Email
    Inherits JaltaRioControls.JaltaRioPopup

    ''' <summary>
    ''' Builds the popup from its XAML; named elements are Nothing until InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
