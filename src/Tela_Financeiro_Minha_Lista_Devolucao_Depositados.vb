Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados.Util
Imports JaltaRio_Funcoes

Partial Public Class Tela_Financeiro_Minha_Lista_Devolucao_Depositados
    Inherits Tela_Financeiro_Minha_Lista_Devolucao

    ''' <summary>
    ''' Returns the cheques of the return form (Devolver); once returned they leave the lists, the form is cleared and
    ''' closes.
    ''' </summary>
    Private Async Sub Confirmou_Devolucao()
        Try
            If Not Await DirectCast(Controlador_Dados, Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2).Devolver() Then Exit Sub
            Limpar_Minha_Lista()
            Controlador_Devolucao.Limpar_Campos()
            Modulo_Animacoes.Ocultar_Tela(_Tela_Dev_Cheques, 300, , , Sub() B_Nova_Busca.Focus())
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

End Class
