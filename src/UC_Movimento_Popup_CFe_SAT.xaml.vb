Imports S9_Classe_Dados
Imports JaltaRioControls

Public Class UC_Movimento_Popup_CFe_SAT
    Inherits JaltaRioPopup


    ''' <summary>
    ''' This popup takes no document and sets no DataContext, so bindings use the inherited one.
    ''' </summary>
    Public Sub New()

        ' Chamada necessária ao projetista.
        InitializeComponent()

    End Sub


End Class
