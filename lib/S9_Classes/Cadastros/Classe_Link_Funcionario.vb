Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The employee shown by the link card of another screen (a movement's seller, a register's employee): Acha1 reads
''' him; Habilita_Botoes tells whether the card offers its buttons.
''' </summary>
Public Class Classe_Link_Funcionario
    Inherits S9Classe_Dados(Of Funcionarios)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Whether the card offers its buttons (opening the register ...).</summary>
    Public Property Habilita_Botoes As Boolean = True

End Class
