Imports System.Windows
Imports System.Windows.Controls
Partial Public Class Ajuda_Rel_Analise_Contas_Recebidas_Receber
    Inherits JaltaRioControls.JaltaRioPopup

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
    End Sub
End Class
