''' <summary>
''' Welcome panel with an empty grid and no logic of its own.
''' </summary>
Public Class Menu_UC_Boas_Vindas

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
