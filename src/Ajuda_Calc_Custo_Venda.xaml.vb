' Popup whose constructor only loads its markup-defined content; it is opened from the help button
' of the cost calculation panel.
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls

Public Class Ajuda_Calc_Custo_Venda
    Inherits JaltaRioPopup

#Region "Propriedades"

#End Region

#Region "Funçoes e subs"

    Sub New()
        InitializeComponent()
    End Sub
#End Region

End Class
