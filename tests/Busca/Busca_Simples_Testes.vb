Imports S9_Classe_Dados
Imports Xunit

''' <summary>
''' The search screen asks its controller for a search by text through S9Classe_Dados.Pesquisar(Texto): the
''' controller's own simple search (IClasse_Dados_Busca_Simples) must receive the text.
''' </summary>
Public Class Busca_Simples_Testes

    Public Class Linha_Busca
        Public Property Ordem As Integer
    End Class

    Public Class Controlador_Busca
        Inherits S9Classe_Dados(Of Linha_Busca)
        Implements IClasse_Dados_Busca_Simples

        Public Texto_Pesquisado As String

        Public Sub New()
            MyBase.New(Sem_Servidor.Conexao, "")
        End Sub

        Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
            Texto_Pesquisado = Texto
        End Sub
    End Class

    <Fact>
    Public Sub Pesquisar_Por_Texto_Chega_A_Busca_Simples_Do_Controlador()
        Dim Controlador As New Controlador_Busca
        Dim Como_Tela_Ve As S9Classe_Dados(Of Linha_Busca) = Controlador

        Como_Tela_Ve.Pesquisar("Maria")

        Assert.Equal("Maria", Controlador.Texto_Pesquisado)
    End Sub

End Class
