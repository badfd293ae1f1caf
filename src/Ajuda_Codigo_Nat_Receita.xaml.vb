''' <summary>
''' Help popup shown next to its help button: Código da natureza da receita.
''' </summary>
Public Class Ajuda_Codigo_Nat_Receita
    Sub New()

        InitializeComponent()

    End Sub

End Class
