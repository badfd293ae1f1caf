''' <summary>The register of the product classes (code, name, Inativo).</summary>
Public Class UC_Cadastro_Classes
    Inherits UC_Cadastro_Basico_Inativo
End Class
