' A WPF user control that prints a purchase quote report through the parent screen's report
' controller, then writes a log entry naming the report type and the quote's description. A
' circular wait overlay is shown before printing and hidden after success and in each catch
' branch. Errors appear in a dialog tied to the combo or the print button. Escape acts like the
' back button, which hides the control and then raises Fechou_Tela. Tela_Pai must be set before
' printing, because every step reads it.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes

Public Class PurchaseQuoteReportsControl
    ''' <summary>
    ''' A new instance is created on each Insere_Espera_Circular call, and Remove hides only the
    ''' most recent one, so the two calls must come in pairs.
    ''' </summary>
    Private _Espera_Circular As Espera_Circular
    Public Event Fechou_Tela()

    Private _Tela_Pai As Tela_Cotacao_Compra
    Public Property Tela_Pai() As Tela_Cotacao_Compra
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Cotacao_Compra)
            _Tela_Pai = value
        End Set
    End Property

#Region "Botões"
    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        ' Fechou_Tela is raised from the callback, so listeners are notified only after the hide
        ' animation has run.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela())
    End Sub

    Private Sub Button_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        Funcoes.Limpa_Mensagens_Erro(Me)
        Call Insere_Espera_Circular()

        Try
            ' If Imprimir throws, the log entry below is skipped.
            Tela_Pai.Controlador_Cotacao.Controlador_Relatorios.Imprimir()

            'Defini os textos do log
            '-----------------------------------------------------------------------------------------------------------------
            Dim texto_log As String = "Imprimiu Relatório de Cotação de Compra. Tipo:" & Tela_Pai.Controlador_Cotacao.Controlador_Relatorios.Tipo_Relatorio.ToString
            texto_log += " na Cotação:" & Tela_Pai.Controlador_Cotacao.Linha.Descricao

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Compras, S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Movimento_Cotacao_Compra, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, texto_log)
            Remove_Espera_Circular()

        Catch ex As Validacao.Campo_Corporate
            ' Only this branch marks cbo_Trocar with the message and hands it to the dialog. The
            ' other branches hand B_Imprimir to the dialog instead.
            cbo_Trocar.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                           Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , False, , , , cbo_Trocar)
            Remove_Espera_Circular()

        Catch ex As Validacao.Campo_Incorreto
            Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                           Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, , , False, , , , B_Imprimir)
            Remove_Espera_Circular()

        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                           Tela_Pai.Tela_Em_Si, "Erro", ex.Message, , , False, , , , B_Imprimir)
            Remove_Espera_Circular()
        End Try
    End Sub
#End Region

    Public Sub Insere_Espera_Circular()
        _Espera_Circular = New Espera_Circular With {
            .Focusable = False,
            .IsTabStop = False
            }

        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, False, 200, 0, True)
    End Sub

    Public Sub Remove_Espera_Circular(Optional Callback_Retorno As Animacoes.Opacidade_CallBack = Nothing)
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Callback_Retorno)
    End Sub

    Private Sub UC_Cotacao_Compra_Relatorios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key starts as handled, and any key other than Escape is reset to unhandled so it
        ' keeps routing normally.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click(sender, e)
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Cotacao_Compra_Relatorios_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Gives the report type combo the initial keyboard focus.
        Me.Combo_Tipo.Focus()
    End Sub
End Class
