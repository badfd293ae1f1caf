''' <summary>Names of the properties a controller's validation covers.</summary>
Public Module Validacao_Controladores

    ''' <summary>Every property of the object (Classe_Liberacao_Por_Filial.Validar_Controlador).</summary>
    Public Const Todas_As_Propriedades As String = "*"

End Module
