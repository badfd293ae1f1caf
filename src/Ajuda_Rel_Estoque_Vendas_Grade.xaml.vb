''' <summary>
''' Popup whose constructor only loads the layout declared in its XAML.
''' </summary>
Public Class Ajuda_Rel_Estoque_Vendas_Grade
    Inherits JaltaRioControls.JaltaRioPopup

    Sub New()
        InitializeComponent()
    End Sub
End Class
