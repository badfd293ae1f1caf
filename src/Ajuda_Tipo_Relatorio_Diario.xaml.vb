' JaltaRioPopup subclass whose constructor only loads the XAML-defined content.
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls

Partial Public Class Ajuda_Tipo_Relatorio_Diario
    Inherits JaltaRioPopup

#Region "Inicializador"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

End Class
