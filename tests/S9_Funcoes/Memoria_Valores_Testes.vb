Imports S9_DirtyChecker
Imports Xunit

Public Class Memoria_Valores_Testes

    <Fact>
    Public Sub Campo_Alterado_Quando_Difere_Do_Valor_Gravado()
        Dim Memoria As New Memoria_Valores
        Dim Nome As New Object, Ativo As New Object
        Memoria.Registrar(Nome, Nothing)
        Memoria.Registrar(Ativo, True)
        Memoria.Registrar(Ativo, False) ' a known field keeps its saved value

        Assert.False(Memoria.Alterado(Nome, ""))          ' empty text is the same as no value
        Assert.True(Memoria.Alterado(Nome, "Maria"))
        Assert.True(Memoria.Alterado(Ativo, False))
        Assert.False(Memoria.Alterado(New Object, "x"))   ' unknown fields never count
        Dim Valores As New Dictionary(Of Object, Object) From {{Nome, ""}, {Ativo, True}}
        Assert.False(Memoria.Algum_Alterado(Function(C) Valores(C)))
        Valores(Nome) = "Maria"
        Assert.True(Memoria.Algum_Alterado(Function(C) Valores(C)))
    End Sub

    <Fact>
    Public Sub Valor_Recebido_Em_Pausa_Passa_A_Ser_O_Gravado()
        Dim Memoria As New Memoria_Valores
        Dim Codigo As New Object
        Memoria.Registrar(Codigo, "")

        Assert.True(Memoria.Recebeu_Valor(Codigo, "0042", Pausado:=True))
        Assert.False(Memoria.Alterado(Codigo, "0042"))
        Assert.True(Memoria.Recebeu_Valor(Codigo, "0043", Pausado:=False))
        Assert.True(Memoria.Alterado(Codigo, "0043"))
        Assert.False(Memoria.Recebeu_Valor(New Object, "1", Pausado:=True))
        Assert.True(Memoria_Valores.Mesmo_Valor(New Object() {1, "a"}, New Object() {1, "a"}))
        Assert.False(Memoria_Valores.Mesmo_Valor(New Object() {1, "a"}, New Object() {2, "a"}))
    End Sub

End Class
