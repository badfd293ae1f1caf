Imports S9_Telas
Imports Xunit

Public Class Calculadora_Digitacao_Testes

    ''' <summary>The digits are kept as typed until an operator: a zero after the point stays, and typing goes on from a value given.</summary>
    <Fact>
    Public Sub Zero_Depois_Do_Ponto_Fica_E_A_Digitacao_Segue_O_Valor()
        Dim Texto = ""
        Texto = Calculadora_Digitacao.Digito(Texto, 0, 1)
        Texto = Calculadora_Digitacao.Ponto(Texto, 1)
        Texto = Calculadora_Digitacao.Digito(Texto, 1, 0)
        Assert.Equal(1.0, Calculadora_Digitacao.Valor(Texto))
        Texto = Calculadora_Digitacao.Digito(Texto, 1, 5)
        Assert.Equal("1.05", Texto)
        Assert.Equal(1.05, Calculadora_Digitacao.Valor(Texto))

        Assert.Equal("0.", Calculadora_Digitacao.Ponto("", 0))
        Assert.Equal("1.05", Calculadora_Digitacao.Ponto("1.05", 1.05))
        ' After a value given (5, nothing typed since, as after a sign change), a digit goes on from it.
        Assert.Equal("53", Calculadora_Digitacao.Digito("", 5, 3))
    End Sub

End Class
