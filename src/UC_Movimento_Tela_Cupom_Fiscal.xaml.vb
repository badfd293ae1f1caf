Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Recursos
Imports JaltaRioControls


''' <summary>
''' This is a plain UserControl, not a JaltaRioPopup, and it sets no DataContext.
''' </summary>
Public Class UC_Movimento_Tela_Cupom_Fiscal
    Inherits System.Windows.Controls.UserControl


    Public Sub New()

        ' Chamada necessária ao projetista.
        InitializeComponent()

    End Sub


End Class
