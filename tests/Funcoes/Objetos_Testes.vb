Imports JaltaRio_Funcoes
Imports Xunit

Public Class Objetos_Testes

    Public Class Origem
        Public Property Ordem As Integer
        Public Property Nome As String
        Public Property Valor As Decimal
        Public Property So_Na_Origem As String
    End Class

    Public Class Destino
        Public Property Ordem As Integer
        Public Property Nome As String
        Public Property Valor As Double?
        Public ReadOnly Property Calculado As String
            Get
                Return "fixo"
            End Get
        End Property
    End Class

    <Fact>
    Public Sub Transfere_As_Propriedades_De_Mesmo_Nome_Menos_As_Ignoradas()
        Dim O As New Origem With {.Ordem = 5, .Nome = "Caneta", .Valor = 2.5D, .So_Na_Origem = "x"}
        Dim D As New Destino With {.Ordem = 9}

        Objetos.Transfere_Dados(O, D, {"Ordem"})

        Assert.Equal(9, D.Ordem)
        Assert.Equal("Caneta", D.Nome)
        Assert.Equal(2.5, D.Valor)
    End Sub

End Class
