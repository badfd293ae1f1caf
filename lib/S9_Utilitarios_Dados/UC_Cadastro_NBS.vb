''' <summary>
''' The register of NBS codes (the services nomenclature): each code is typed as published, with its
''' description.
''' </summary>
Public Class UC_Cadastro_NBS
    Inherits UC_Cadastro_Basico_Inativo_Sem_Proximo_Codigo
End Class
