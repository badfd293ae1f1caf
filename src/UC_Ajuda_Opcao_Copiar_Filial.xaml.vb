''' <summary>
''' Help popup shown next to its help button: Copiar filial.
''' </summary>
Public Class UC_Ajuda_Opcao_Copiar_Filial
    Sub New()

        InitializeComponent()

    End Sub

End Class
