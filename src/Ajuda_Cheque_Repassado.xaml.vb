''' <summary>
''' Help popup shown next to its help button: Cheque repassado.
''' </summary>
Public Class Ajuda_Cheque_Repassado
    Sub New()

        InitializeComponent()

    End Sub

End Class
