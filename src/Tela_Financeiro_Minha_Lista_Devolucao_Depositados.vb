Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados.Util
Imports JaltaRio_Funcoes

Partial Public Class Tela_Financeiro_Minha_Lista_Devolucao_Depositados
    Inherits Tela_Financeiro_Minha_Lista_Devolucao

    ''' <summary>
    ''' Returns the selected deposited cheques; any failure, including an empty selection, is shown
    ''' to the user in a dialog.
    ''' </summary>
    Public Overrides Async Sub Clicou_Executar_Acao()
        Try
            If Controlador.Lista_Selecionados.Count = 0 Then
                Throw New Exception("Ao menos um cheque deve ser selecionado para ser devolvido.")
            End If

            ' Awaited first so nothing is logged or removed from the lists unless the return
            ' succeeds.
            Await Controlador_Devolucao.Processar_Devolucao()

            Controlador.Minha_Lista.Clear()
            For Each Item In Controlador.Lista_Selecionados
                Dim Texto_Log As String = "Devolvido o cheque Nº " & Item.Cheque_Numero & ".  Cliente: " & Item.Codigo_Cliente & ".  Descrição: " & Item.Descricao & ".  Valor: " & Format(Item.Valor_Base, "###,###,##0.00")
                Log.Log.Escrever(Log.[Enum].Modulo.Telas, Log.[Enum].Telas.Financeiro_Minha_Lista_Devolução_Depositados, Log.[Enum].Acao_INTERMEDIARIO.Salvar, Texto_Log)
            Next
            ' Runs after logging because the log loop still reads the selected items.
            Observable.RemoveRange(Controlador.Lista_Filtrada, Controlador.Lista_Selecionados)
            Modulo_Animacoes.Ocultar_Tela(_Tela_Dev_Cheques)

            Controlador_Devolucao.Limpar_Campos()

            MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        Catch ex As Exception
            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
        End Try


    End Sub

End Class
