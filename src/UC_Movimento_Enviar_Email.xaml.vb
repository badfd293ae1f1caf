' Declares the class UC_Movimento_Enviar_Email with no members in this file, importing S9_Email
' and the OpenXml packaging namespaces.
Imports S_9_Classes___Colecoes_de_Dados
Imports S9_Classes

#Region "Utils de comunicação e impressão"
Imports S9_Email
#End Region

Imports DocumentFormat
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging

#Region "Utils de Barra de Progresso e Background Worker"
#End Region

Public Class UC_Movimento_Enviar_Email

End Class
