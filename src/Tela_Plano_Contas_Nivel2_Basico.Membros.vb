Imports JaltaRio_Classe_Dados
Imports S9_Funcoes

''' <summary>
''' The member the level 2 basic register calls when its search ends and none of its pieces declares.
''' </summary>
Partial Public Class Tela_Plano_Contas_Nivel2_Basico

    ''' <summary>The search of the registered accounts ended: its wait leaves the screen, and a failure is shown.</summary>
    Private Sub terminou_Pesquisar(e As Pesquisa_ConcluidaEventArgs)
        Modulo_Animacoes.Ocultar_Tela(_Espera_Pesquisa, 300, 0, True)
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Medio, , Filtro)
        End If
    End Sub

End Class
