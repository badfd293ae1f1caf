Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>One sent e-mail read to be shown (its HTML message), from the sent e-mails maintenance.</summary>
Public Class Classe_Emails_Enviados_Visualizar
    Inherits S9Classe_Dados(Of View_Emails_Enviados)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

End Class
