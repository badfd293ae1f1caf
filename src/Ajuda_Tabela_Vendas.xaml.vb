' Code-behind for a popup help panel that only initialises its XAML-defined content.
Imports JaltaRioControls

Public Class Ajuda_Tabela_Vendas
    Inherits JaltaRioPopup

#Region "Construtor"


    Public Sub New()

        InitializeComponent()

    End Sub

#End Region


End Class
