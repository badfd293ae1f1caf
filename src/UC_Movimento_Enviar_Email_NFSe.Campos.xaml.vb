' Declares two public fields: an integer and a mail-merge header whose events it can handle.
Imports S9_Email

Public Class UC_Movimento_Enviar_Email_NFSe

#Region "Propriedades"

    Public CallBack_Aba As Integer

    Public WithEvents Mala_Direta As S9_Mala_Direta_Cabecalho

#End Region

End Class
