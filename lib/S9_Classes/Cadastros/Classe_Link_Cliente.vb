Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The customer or supplier shown by the link card of another screen: Acha1 reads the register of that key and then
''' raises Pesquisas_Concluidas; Habilita_Botoes tells whether the card offers its buttons.
''' </summary>
Public Class Classe_Link_Cliente
    Inherits S9Classe_Dados(Of Cli_For)

    ''' <summary>The register of the card was read (or found missing).</summary>
    Public Event Pesquisas_Concluidas()

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Whether the card offers its buttons (opening the register ...).</summary>
    Public Property Habilita_Botoes As Boolean = True

    ''' <summary>Reads the register of key Ordem and tells the card.</summary>
    Public Overloads Function Acha1(Ordem As Integer) As Boolean
        Dim Achou = Acha1(Function(C) C.Ordem = Ordem, Nothing, True)
        RaiseEvent Pesquisas_Concluidas()
        Return Achou
    End Function

End Class
