' Code-behind for a popup that only runs its XAML initialization.
Imports System.Windows.Controls.Primitives

Public Class Ajuda_Pedido_Compra
    Inherits JaltaRioControls.JaltaRioPopup

#Region " Construtor "

    Public Sub New()

        InitializeComponent()

    End Sub

#End Region

End Class
