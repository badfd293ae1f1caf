''' <summary>
''' Help popup shown next to its help button: Aviso aos clientes.
''' </summary>
Public Class Ajuda_Rel_Aviso_Clientes
    Sub New()

        InitializeComponent()

    End Sub

End Class
