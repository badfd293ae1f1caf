''' <summary>
''' Makes UC_Classificacao_Produtos_ABC_Gravar a UserControl; the ABC screen selects it and focuses
''' its Tipo field.
''' </summary>
Public Class UC_Classificacao_Produtos_ABC_Gravar
        Inherits UserControl

End Class
