''' <summary>
''' There is no Inherits here because the class generated from the markup supplies the JaltaRioPopup
''' base type.
''' </summary>
Public Class Ajuda_Codigo_Assinante

    ''' <summary>Holds none of the code's hidden texts (see Tela_Busca_Simples.Recursos): the labels stay blank.</summary>
    Public Shared ReadOnly Property Recursos As New Tela_Busca_Simples.Tabela_Recursos

End Class
