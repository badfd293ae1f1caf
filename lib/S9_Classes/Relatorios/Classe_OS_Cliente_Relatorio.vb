Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Report of the service orders by customer: the orders of the branch and customer chosen (all when none) opened in the
''' period, in the situation and general kind chosen, finalized (delivered) in the finalization period when one is given,
''' under their customer. Pesquisar_OS_Cliente reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_OS_Cliente_Relatorio
    Inherits Classe_OS_Relatorio

    ''' <summary>The orders of the filters (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_OS_Cliente()
        Pesquisar()
    End Sub

    Protected Overrides Function Grupo(Linha As Linha_OS) As String
        Return Linha.Cliente
    End Function

    ''' <summary>The screen marks the finalization dates of a Campo_Incorreto named "Data Inicial" or "Data Final".</summary>
    Protected Overrides Function Erro_Conclusao(Final As Boolean, Mensagem As String) As Exception
        Return New Campo_Incorreto(If(Final, "Data Final", "Data Inicial"), Mensagem)
    End Function

    ''' <summary>The orders under their customer.</summary>
    Protected Overrides Function Novo_Layout() As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio("OS - Cliente")
        Layout.Campo_Grupo = "Cliente"
        Layout.Titulo_Grupo = "Cliente: "
        Return Layout.Coluna("Numero", "OS").Coluna("Data", "Abertura", "dd/MM/yyyy").Coluna("Item", "Item").Coluna("Tecnico", "Técnico")
    End Function

End Class
