''' <summary>
''' Popup control whose constructor only loads its XAML-defined content.
''' </summary>
Public Class Ajuda_Novo_Grupo_Agenda
    Inherits JaltaRioControls.JaltaRioPopup

    Public Sub New()

        Me.InitializeComponent()

    End Sub

End Class
