' Prints the report set up on this screen when the print button is clicked, and logs the print
' with the report type's name. While the controller prints, a circular waiting screen covers the
' view. If printing throws, the exception's field name picks the control to mark and focus. The
' waiting screen is then hidden, and a dialog shows the exception message once hiding completes.
' The log entry is filed under a different screen depending on where the report was opened from.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Tabelas
Imports S9_Classe_Dados.Util.WPF
Imports S9_Excecao

Partial Public Class FluxoCaixaFuturoScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region " BOTÕES "

    ''' <summary>
    ''' Clears old errors, shows the spinner, awaits Controlador.Imprimir, then logs.
    ''' Controlador.Imprimir may throw one of three validation exceptions or any other exception,
    ''' and each has its own handler below.
    ''' </summary>
    Private Async Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click

#Region " VARIÁVEIS "

        Dim Tela_Foco As Control
        Dim Mensagem As String

#End Region

        ' Removes error marks left by an earlier attempt, so only this attempt's messages stay on
        ' the controls.
        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        ' Default focus target; it stays the print button when an exception's field name matches
        ' no case below.
        Tela_Foco = btnImprimir

        ' A new waiting screen is stored in the _Tela_Espera field on each click, and the catch
        ' blocks hide that same instance.
        _Tela_Espera = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try

            Await Controlador.Imprimir()

            ' The text is "Imprimiu relatório - " followed by whatever Ex_Enumeradores.Ler_Nome
            ' returns for Controlador.Tipo.
            Mensagem = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo)

            ' The logged screen depends on _Tela_Origem: Fechamento logs Tela_Fechamento_De_Folha,
            ' and any other origin logs Folha_De_Pagamento.
            Call S9_Classe_Dados.Util.Log.Log.Escrever(
                                Util.Log.[Enum].Modulo.Financeiro,
                                If(_Tela_Origem = S9_Ambiente.Enumerador.Relatorios.Tela_De_Origem_Relatorio.Fechamento, Util.Log.[Enum].Telas.Tela_Fechamento_De_Folha, Util.Log.[Enum].Telas.Folha_De_Pagamento),
                                Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir,
                                Mensagem)


        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Names are compared as exact strings, so a different spelling or case leaves focus on
            ' btnImprimir and marks no control.
            Select Case ex.Nome_Campo

                Case "Data Inicial"

                    Tela_Foco = Dtp_Inicio

                    Dtp_Inicio.Mensagem_Erro = ex.Message

                Case "Data Final"

                    Tela_Foco = Dtp_Fim

                    Dtp_Fim.Mensagem_Erro = ex.Message

                Case "Tipo"

                    Tela_Foco = cbo_Tipo

                    cbo_Tipo.Mensagem_Erro = ex.Message

            End Select

            ' The dialog opens in Ocultar_Tela's completion callback, so it appears only after the
            ' waiting screen is gone, and it receives the control chosen above.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, , , ,
                                          Sub()
                                              Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                                                             ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                                                             Tela_Foco)
                                          End Sub)

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            Select Case ex.Nome_Campo

                Case "Filial Acesso"

                    Tela_Foco = Text_Filial

                    Text_Filial.Mensagem_Erro = ex.Message

            End Select

            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, , , ,
                                          Sub()
                                              Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                                                             ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                                                             Tela_Foco)
                                          End Sub)

        Catch ex As Excecoes.Validacao.Campo_Corporate

            ' Only "Valor aproximado vendas" gets an inline error; the Saturday, Sunday and
            ' holiday cases just move focus.
            Select Case ex.Nome_Campo

                Case "Valor aproximado vendas"

                    Tela_Foco = Valor_Aproximado

                    Valor_Aproximado.Mensagem_Erro = ex.Message

                Case "Empresa Trabalha Sabado"

                    Tela_Foco = Empresa_Trabalha_Sabados

                Case "Empresa Trabalha Domingo"

                    Tela_Foco = Empresa_Trabalha_Domingos

                Case "Ocultar Feriados"

                    Tela_Foco = Ocultar_Feriados

            End Select

            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, , , ,
                                          Sub()
                                              Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                                                             ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                                                             Tela_Foco)
                                          End Sub)

        Catch ex As Exception

            ' Any other exception is shown with the title "Erro" instead of "Atenção", with focus
            ' left on the print button.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, , , ,
                                          Sub()
                                              Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message,
                                                             ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                                                             Tela_Foco)
                                          End Sub)

        End Try

    End Sub

#End Region

End Class
