Imports S9_Telas
Imports Xunit

Public Class Verificador_Noticias_Testes

    ''' <summary>
    ''' With the news feed out of reach the check keeps going quietly: nothing changes, no listener is told, and only
    ''' when asked to (Joga_Excecao) does the caller get the error.
    ''' </summary>
    <Fact>
    Public Sub Sem_Feed_Nada_Muda_E_So_Joga_Excecao_Quando_Pedido()
        Dim Verificador As New Verificador_Noticias
        Dim Avisos = 0
        AddHandler Verificador.Mudou_Valor, Sub(Novo_Valor) Avisos += 1

        Verificador.Atualiza_Valor()
        Assert.Equal(0, Avisos)

        Assert.Throws(Of Exception)(Sub() Verificador.Atualiza_Valor(True))
        Assert.Equal(0, Avisos)
    End Sub

End Class
