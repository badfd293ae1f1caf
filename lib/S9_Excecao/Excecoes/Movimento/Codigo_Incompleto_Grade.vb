Namespace Excecoes.Movimento

    ''' <summary>
    ''' The code typed names the product but not the item of it (de grade: falta informar o tamanho e a cor).
    ''' The product found travels in Ordem_Prod_Serv, Codigo_Prod_Serv and Nome_Prod_Serv.
    ''' </summary>
    Public Class Codigo_Incompleto_Grade
        Inherits Exception

        Public ReadOnly Property Ordem_Prod_Serv As Integer
        Public ReadOnly Property Codigo_Prod_Serv As String
        Public ReadOnly Property Nome_Prod_Serv As String

        Public Sub New(Ordem_Prod_Serv As Integer, Codigo_Prod_Serv As String, Nome_Prod_Serv As String, Optional Mensagem As String = "")
            MyBase.New(If(String.IsNullOrEmpty(Mensagem), "O código '" & Codigo_Prod_Serv & "' é de um produto de grade: falta informar o tamanho e a cor.", Mensagem))
            Me.Ordem_Prod_Serv = Ordem_Prod_Serv
            Me.Codigo_Prod_Serv = Codigo_Prod_Serv
            Me.Nome_Prod_Serv = Nome_Prod_Serv
        End Sub

    End Class

End Namespace
