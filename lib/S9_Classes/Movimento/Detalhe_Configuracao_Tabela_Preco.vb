Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' What a price table allows (its name and greatest discounts on products and services), read by the key the
''' consignment item keeps (Buscar.ByChaveEstrangeira).
''' </summary>
Public Class Detalhe_Configuracao_Tabela_Preco

    ''' <summary>Reads the price table settings by the key kept in another row.</summary>
    Public Class Busca
        ''' <summary>The settings of the price table Ordem_Tabela_Preco (Nothing when there is none).</summary>
        Public Function ByChaveEstrangeira(Ordem_Tabela_Preco As Integer) As Detalhe_Configuracao_Tabela_Preco
            If Ordem_Tabela_Preco = 0 Then Return Nothing
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Contexto.Set(Of Tabelas_Preco)().AsNoTracking().Where(Function(T) T.Ordem = Ordem_Tabela_Preco).
                    Select(Function(T) New Detalhe_Configuracao_Tabela_Preco With {.Ordem = T.Ordem, .Nome = T.Nome, .Desconto_Maximo = T.Desconto_Maximo,
                                                                                   .Desconto_Maximo_Serv = T.Desconto_Maximo_Serv}).FirstOrDefault()
            End Using
        End Function
    End Class

    Public Shared ReadOnly Property Buscar As New Busca

    Public Property Ordem As Integer
    Public Property Nome As String
    Public Property Desconto_Maximo As Decimal
    Public Property Desconto_Maximo_Serv As Decimal

End Class
