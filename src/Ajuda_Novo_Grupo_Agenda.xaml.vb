Public Class Ajuda_Novo_Grupo_Agenda
    Inherits IdealSoftControls.IdealSoftPopup

    ''' <summary>
    ''' Only loads the XAML; the popup adds no behaviour of its own.
    ''' </summary>
    Public Sub New()

        Me.InitializeComponent()

    End Sub

End Class
