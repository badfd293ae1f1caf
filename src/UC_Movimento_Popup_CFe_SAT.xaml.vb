Imports S9_Classe_Dados
Imports JaltaRioControls

Public Class UC_Movimento_Popup_CFe_SAT
    Inherits JaltaRioPopup


    ''' <summary>
    ''' This popup takes no document: its caller gives the CF-e as its DataContext, which the fields show.
    ''' </summary>
    Public Sub New()

        ' Chamada necessária ao projetista.
        InitializeComponent()

    End Sub


End Class
