' A JaltaRioPopup subclass whose constructor only loads its XAML-defined content and adds no
' behaviour.
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls

Partial Public Class Ajuda_Relatorio_Financeiro_Diario
    Inherits JaltaRioPopup

#Region "Inicializador"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

End Class
