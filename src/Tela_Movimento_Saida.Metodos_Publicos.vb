' Public entry points of the outbound movement screen, all working through the shared
' Controlador_Movimento and the Tela_Raiz/Tela_Em_Si pair used to place overlays and dialogs. They
' pass the financial update to the controller, copy the current outbound movement under a chosen
' operation and log it, list the service orders already imported in a modal dialog, and print a
' TEF receipt. The copy and the listing wrap their slow await in a circular wait animation.
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Classe_Dados

Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements ITEF_Envio_Nota

    Public Async Function Atualiza_Nota_Financeiro() As Task
        Await Me.Controlador_Movimento.Atualiza_Nota_Financeiro()
    End Function

    Public Async Function Copiar_Saida_Operacao(Operacao As Operacoes) As Task
        ' A null operation returns before any animation is shown, so nothing is left to hide.
        If Operacao Is Nothing Then Return

        Dim Animacao As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Animacao, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Await Me.Copia_Saida(Operacao.Ordem, False, False)

        ' The log reads the controller's current line sequence after the copy has finished, along
        ' with the operation code and name.
        Me.Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Copiou_para_Workflow,
                        "Copiou Saída. Sequência: " & CStr(Me.Controlador_Movimento.Linha.Sequencia) &
                        " Operação: " & CStr(Operacao.Codigo) & " - " & Operacao.Nome, False, False)

        Modulo_Animacoes.Ocultar_Tela(Animacao, 300, 0, True, Nothing, False, Nothing)
    End Function

    Public Async Function Mostra_Ordens_Importadas() As Task
        Dim Mensagem As String = ""
        Dim Animacao As New Espera_Circular

        Await Modulo_Animacoes.Exibir_TelaAsync(Animacao, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)

        Try
            Dim Ordens_Importadas As IEnumerable(Of Integer) = Await Me.Controlador_Movimento.Retornar_Numero_OS_Ja_Importada()

            ' The animation is hidden right after the query, so the dialog below never opens
            ' behind it.
            Await Modulo_Animacoes.Ocultar_TelaAsync(Animacao, 300, 0, True, False, Nothing)

            ' Null and empty results both give the "none imported" message; otherwise the numbers
            ' are joined with ", ", so orders 12 and 15 give "12, 15".
            If Ordens_Importadas IsNot Nothing AndAlso Ordens_Importadas.Any() Then
                Mensagem = "Ordens de Serviço importadas:" & vbCrLf & vbCrLf
                Mensagem &= String.Join(", ", Ordens_Importadas.Select(AddressOf ToOrderText))
            Else
                Mensagem = "Nenhum Ordem de Serviço importada até o momento."
            End If
        Catch ex As Exception
            ' Errors are shown in the same dialog instead of being rethrown. The hide is
            ' synchronous because Await cannot appear in a Catch block.
            Modulo_Animacoes.Ocultar_Tela(Animacao, 300, 0, True, Nothing, False, Nothing)
            Mensagem = Funcoes.Monta_String_Excecoes(ex)
        End Try

        Await Dialogo.ExibirAsync(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "",
                                  Tamanhos_Dialogo_Modal.Medio, Nothing, Me.Retorna_Objeto_Foco_Aba_Atual(), "",
                                  System.Windows.TextAlignment.Center, False, True, False)
    End Function

    Public Async Function Imprime_Relatorio_TEF(Comprovante As Object) As Task
        Relatorio.Abrir1(New Relatorio_TEF(Comprovante), True, False, Classe_Configuracao_Impressoras.Impressoes.TEF, Nothing, Nothing, "Shop Control 9", False)
        ' The report call runs synchronously; the yield gives the function an await, so callers
        ' still receive a Task.
        Await Task.Yield()
    End Function

End Class
