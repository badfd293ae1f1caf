Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The branch shown by the link card of another screen (a movement's branch): Acha1 reads it; Habilita_Botoes tells
''' whether the card offers its buttons.
''' </summary>
Public Class Classe_Link_Filial
    Inherits S9Classe_Dados(Of Filiais)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Whether the card offers its buttons (opening the register ...).</summary>
    Public Property Habilita_Botoes As Boolean = True

End Class
