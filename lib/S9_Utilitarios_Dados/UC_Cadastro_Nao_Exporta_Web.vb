''' <summary>
''' The basic register of a table whose rows can be kept out of the web export: besides Inativo it
''' shows the Nao_Exporta_Web flag of the rows.
''' </summary>
Public Class UC_Cadastro_Nao_Exporta_Web
    Inherits UC_Cadastro_Basico_Inativo

    Protected Overrides ReadOnly Property Marcacoes As Dictionary(Of String, String)
        Get
            Return New Dictionary(Of String, String) From {{"Inativo", "Inativo"}, {"Nao_Exporta_Web", "Não exporta para a web"}}
        End Get
    End Property

End Class
