' Handles the print button of the last-purchase report, which runs only when the Corporate setting
' is enabled and otherwise just shows a notice. A local wait screen is shown, the controller
' searches last purchases, the action is logged and the reports are opened. Each failure stores
' its message in Mensagem and may point Ctl at the offending field. After one shared hide of the
' wait screen, a single error dialog shows the message and returns focus to Ctl.
Imports System.Windows
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Classes
Imports S9_Classe_Dados.Util.Log
Imports S9_Ambiente

Partial Public Class Tela_Rel_Ultima_Compra_Produtos
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "IMPRIMIR"

    Private Async Sub Botao_Imprimir(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Limpa_Mensagens_Erro(Me)

        Dim Espera As New Espera_Circular

        Dim Ctl As FrameworkElement = btnImprimir

        Dim Mensagem As String = Nothing

        ' Checked before the wait screen exists, so the early exit has nothing to hide.
        If Ambiente.Seguranca.Habilita_Corporate = False Then

            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Alto, Nothing, btnImprimir, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        ' Shown outside the Try, so a failure while displaying it does not become an error dialog.
        Await Exibir_TelaAsync(Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)

        Try

            Await Controlador.Pesquisar_Ultimas_Compras()

            Dim acao As String = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome([Enum]:=Controlador.Tipo)
            Escrever(Modulo:=S9_Classe_Dados.Util.Log.Enum.Modulo.Servicos_Telas, Telas:=S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Rel_Ultima_Compra_Produtos, Acao:=S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir_Relatorio, Descricao:=acao)

            'retorno foco
            Relatorio.Retorno_Foco = btnImprimir

            Controlador.Abrir_Relatorios()

        Catch ex As Campo_Obrigatorio_Branco

            Select Case ex.Nome_Campo

                Case "Filial"

                    Ctl = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message

                Case "Tabela de Custo"

                    Ctl = Tabela_Custo
                    Tabela_Custo.Mensagem_Erro = ex.Message

            End Select

            Mensagem = ex.Message

        Catch ex As Campo_Incorreto

            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Ctl = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
            End Select

            Mensagem = ex.Message

        Catch ex As Exception

            Mensagem = ex.Message

        End Try

        ' Reached on success and after every caught failure, so the wait screen is gone before any
        ' dialog appears.
        Await Ocultar_TelaAsync(Espera, 300, 0, True, False, Nothing)

        ' Mensagem is set only in the catch blocks, so a successful print skips the dialog.
        If Not Mensagem Is Nothing Then

            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Erro", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Alto, Nothing, Ctl, "", TextAlignment.Center, False, True, False)

        End If

    End Sub

#End Region

End Class
