Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports Xunit

Public Class Movimento_Caixa_Vale_Testes

    <Fact>
    Public Sub Acoes_Da_Lista_Do_Vale_Passam_Na_Validacao_Uma_Entrando_E_Outra_Saindo()
        Dim Vale As New Classe_Caixa_Movimento_v2.Controlador_Aba_Vale With {.Valor = 10D}
        Dim Sinais As New List(Of Integer)
        For Each Item In Ambiente.Credito_Debitos
            Vale.Acao = CType([Enum].ToObject(GetType(Credito_Debito), Item.Codigo), Credito_Debito)
            Vale.Validar(4)
            Sinais.Add(Classe_Caixa_Movimento_v2.Controlador_Aba_Especie.Sinal(Vale.Acao))
        Next
        Assert.Equal({1, -1}, Sinais)
    End Sub

End Class
