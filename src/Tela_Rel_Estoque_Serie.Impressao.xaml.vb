' Prints the serial stock report, but only when the environment's Corporate flag is set. Without
' that flag, a small dialog explains the restriction and the method returns before any wait
' animation appears. Otherwise it awaits the controller's serial stock search, logs the print with
' the report type's name, opens the report and hides the wait. An incorrect-field error naming
' "Filial Acesso" marks the branch text box and makes it the dialog's help target. Other errors
' show their message with no help target.
#Region "Imports"

Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes


#End Region

Partial Public Class Tela_Rel_Estoque_Serie
    Inherits JaltaRioTela_Acoplavel

#Region "Metodos"

#Region "Botões"

#Region "Imprimir"

    Private Async Function _Btn_Imprimir_Click() As Task Handles btnImprimir.Click

        'Caso não tenha Corporate ou Corporate Plus
        If Not Ambiente.Seguranca.Habilita_Corporate Then

            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           "Este relatório é exclusivo das versões Corporate / Corporate Plus.",
                           bTamanho:=Tamanhos_Dialogo_Modal.Pequeno_1LIN_2BTN,
                           Objeto_Ajuda:=btnImprimir)

            ' Returning here means the wait animation is never shown, so this path needs no hide
            ' call.
            Exit Function
        End If

        'Animação espera
        Dim Ctrl_Espera = New Espera_Circular
        Await Modulo_Animacoes.Exibir_TelaAsync(Ctrl_Espera, Tela_Raiz, Tela_Em_Si)

        ' The search, the log and the opening of the report run in this order, so a failed search
        ' neither logs nor opens anything.
        Try

            'Busca estoque serie
            Await Controlador.Pesquisar_Estoque_Serie

            'Log 
            Dim msg As String = "Imprimiu relatório - " & Controlador.Tipo.Ler_Nome
            Log.Escrever([Enum].Modulo.Comercial, [Enum].Telas.Relatório_Produtos_Estoque_Serie, [Enum].Acao_INTERMEDIARIO.Imprimir_Relatórios, msg)

            'Abre relatório
            Controlador.Abrir_Relatorio()

            'Ocuta espera
            Modulo_Animacoes.Ocultar_Tela(Ctrl_Espera)

        Catch ex As Campo_Incorreto

            ' Starts as the print button, so the dialog still has a help target when the field
            ' name matches no case.
            Dim Botao As Objeto_IdealGUI = btnImprimir

            ' Only "Filial Acesso" is mapped to a control. For example, ex.Nome_Campo = "Filial
            ' Acesso" sets Text_Filial's error text and sets Botao = Text_Filial. Any other name
            ' leaves Botao on the print button and marks no field.
            Select Case ex.Nome_Campo

                Case "Filial Acesso"

                    Botao = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message

            End Select

            ' The dialog opens inside the hide callback, so it appears after the wait animation is
            ' gone and points at the control chosen above.
            Modulo_Animacoes.Ocultar_Tela(Ctrl_Espera,
                                          Call_Back:=Sub()

                                                         Dialogo.Exibir(Tela_Raiz,
                                                                          Tela_Em_Si,
                                                                          "Atenção",
                                                                          ex.Message,
                                                                          bTamanho:=Tamanhos_Dialogo_Modal.Pequeno_1LIN_2BTN,
                                                                          Objeto_Ajuda:=Botao)

                                                     End Sub)


        Catch ex As Exception

            ' Other failures pass Nothing as the help object, so the dialog highlights no control.
            Modulo_Animacoes.Ocultar_Tela(Ctrl_Espera,
                                          Call_Back:=Sub()

                                                         Dialogo.Exibir(Tela_Raiz,
                                                                          Tela_Em_Si,
                                                                          "Atenção",
                                                                          ex.Message,
                                                                          bTamanho:=Tamanhos_Dialogo_Modal.Pequeno_1LIN_2BTN,
                                                                          Objeto_Ajuda:=Nothing)

                                                     End Sub)
        End Try

    End Function

#End Region

#End Region
#End Region
End Class
