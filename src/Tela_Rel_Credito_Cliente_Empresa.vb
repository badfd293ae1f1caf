' Declares one private parameterless delegate type, LimparCampos, inside this partial class.
Imports S9_Classes


Partial Class Tela_Rel_Credito_Cliente_Empresa

#Region " Métodos das Telas "

    Private Delegate Sub LimparCampos()

#End Region

End Class
