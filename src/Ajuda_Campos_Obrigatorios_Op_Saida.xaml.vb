''' <summary>
''' Help popup shown next to its help button: Campos obrigatórios.
''' </summary>
Public Class Ajuda_Campos_Obrigatorios_Op_Saida
    Sub New()

        InitializeComponent()

    End Sub

End Class
