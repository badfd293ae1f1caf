' Declares the class with empty property and method regions and no members.
Imports S9_Classes
Imports S9_Classe_Dados.Util.Log
Imports S9_Email

Public Class UC_Movimento_Enviar_Email_NFe

#Region "Propriedades"

#End Region

#Region "Métodos"

#Region "Criar dados"


#End Region

#End Region

End Class
