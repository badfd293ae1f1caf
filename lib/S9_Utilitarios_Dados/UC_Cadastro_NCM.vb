''' <summary>
''' The register of NCM codes (the goods nomenclature): each code is typed as published, with its
''' description.
''' </summary>
Public Class UC_Cadastro_NCM
    Inherits UC_Cadastro_Basico_Inativo_Sem_Proximo_Codigo
End Class
