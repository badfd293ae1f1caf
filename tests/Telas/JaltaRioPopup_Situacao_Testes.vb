Imports JaltaRioControls
Imports Xunit

Public Class JaltaRioPopup_Situacao_Testes

    ''' <summary>
    ''' Screens create a new help popup only when the last one reports a closed state, each screen naming that
    ''' state its own way; every such name must read as closed, and only the shown names as open.
    ''' </summary>
    <Fact>
    Public Sub Todo_Nome_De_Popup_Fechado_Equivale_A_Fechado()
        Dim Abertos = {"Aberto", "Mostrando"}
        For Each Nome In [Enum].GetNames(GetType(JaltaRioPopup_Situacao))
            Dim Valor = DirectCast([Enum].Parse(GetType(JaltaRioPopup_Situacao), Nome), JaltaRioPopup_Situacao)
            Dim Esperado = If(Abertos.Contains(Nome), JaltaRioPopup_Situacao.Aberto, JaltaRioPopup_Situacao.Fechado)
            Assert.True(Valor = Esperado, Nome)
        Next
    End Sub

End Class
