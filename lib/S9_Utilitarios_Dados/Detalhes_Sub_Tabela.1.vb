Imports System.Linq.Expressions

''' <summary>
''' Detalhes_Sub_Tabela whose key is not tied to a row type of its own.
''' </summary>
Public Class Detalhes_Sub_Tabela(Of T As Class)
    Inherits Detalhes_Sub_Tabela(Of T, Detalhe_Sub_Tabela_Padrao)

    Public Sub New(Conexao As String, Campo_Chave As String, Campo_Detalhe As String, Campo_Salvar As String,
                   Optional Valor_Maximo As Decimal = 0,
                   Optional Filtro As Expression(Of Func(Of T, Boolean)) = Nothing,
                   Optional Campo_Adicional As String = "",
                   Optional Modelo As Object = Nothing)
        MyBase.New(Conexao, Campo_Chave, Campo_Detalhe, Campo_Salvar, Valor_Maximo, Filtro, Campo_Adicional, Modelo)
    End Sub

End Class
