' Prints the movement-by-operation report. It shows the Tela_Espera wait screen, awaits the
' controller's sales search and logs the print with the report type's name. The catch branches are
' tried in order. A blank required field marks the matching control in the general user control.
' Corporate and incorrect-field errors show their message with the current help target, and any
' other exception shows its message with none. Every branch opens its dialog from the hide
' callback of Tela_Espera.
#Region "Imports"

Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes


#End Region

Partial Public Class Tela_Rel_Movimentacao_Por_Operacao

#Region "Metodos"

#Region "Funcoes"


#End Region

#Region "Botões"

#Region "Imprimir"

    Private Async Function _Btn_Imprimir_Click() As Task Handles BtnImprimir.Click

        'Declaração
        Dim objCtrError As Objeto_IdealGUI = BtnImprimir
        ' Each blank-field case assigns the same general user control this variable starts with.
        Dim ActiveUserControl = _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral
        ' Filled only in the blank-field branch, where it supplies the message written on the
        ' field.
        Dim msgErro As String

        ' The wait screen is shown inside the Try, so a failure while showing it also reaches the
        ' catch branches that hide Tela_Espera.
        Try
            'Animação espera
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100)

            'Busca vendas
            Await Controlador.Pesquisar_Vendas

            'Log - Tipo relatório
            Dim msg As String = "Imprimiu relatório - " & Controlador.Tipo_Relatorio.Ler_Nome
            ' Logging follows the awaited search, so it records only searches that finished
            ' without an exception.
            Log.Escrever([Enum].Modulo.Comercial, [Enum].Telas.Relatório_Produtos_Movimentacao_Por_Operacao, [Enum].Acao_INTERMEDIARIO.Imprimir_Relatórios, msg)

        Catch ex As Campo_Obrigatorio_Branco

            msgErro = ex.Message

            ' Maps the field name to its control: "Filial" marks Busca_Filial, and "Data Inicial"
            ' and "Data Final" mark the start and end date pickers. For example, Nome_Campo =
            ' "Data Final" sets the end picker's error text and makes it the dialog's help target.
            ' An unmatched name leaves the print button as the target and marks no field.
            Select Case ex.Nome_Campo
                Case "Filial"
                    _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral.Busca_Filial.Mensagem_Erro = msgErro
                    objCtrError = _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral.Busca_Filial
                    ActiveUserControl = _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral
                Case "Data Inicial"
                    _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral.Datepicker_data_inicial.Mensagem_Erro = msgErro
                    objCtrError = _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral.Datepicker_data_inicial
                    ActiveUserControl = _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral

                Case "Data Final"
                    _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral.Datepicker_data_final.Mensagem_Erro = msgErro
                    objCtrError = _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral.Datepicker_data_final
                    ActiveUserControl = _UC_Tela_Rel_Movimventacao_Por_Operacao_Geral

            End Select
            ' The dialog is shown from the hide callback, so it opens after the wait screen closes
            ' and points at the control chosen above.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera,
                                          Call_Back:=Sub()
                                                         Dialogo.Exibir(Tela_Raiz,
                                                                        Tela_Em_Si,
                                                                        "Atenção",
                                                                        ex.Message,
                                                                        bTamanho:=Tamanhos_Dialogo_Modal.Pequeno_1LIN_2BTN,
                                                                        Objeto_Ajuda:=objCtrError)
                                                     End Sub)
        Catch ex As Campo_Corporate

            ' Corporate restriction errors reuse objCtrError, which on this path is still the
            ' print button.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera,
                                          Call_Back:=Sub()
                                                         Dialogo.Exibir(Tela_Raiz,
                                                                        Tela_Em_Si,
                                                                        "Atenção",
                                                                        ex.Message,
                                                                        bTamanho:=Tamanhos_Dialogo_Modal.Pequeno_1LIN_2BTN,
                                                                        Objeto_Ajuda:=objCtrError)
                                                     End Sub)

            ' Ends the handler right after scheduling the dialog, as the later branches also do.
            Exit Function

        Catch ex As Campo_Incorreto

            ' Incorrect-field errors keep the print button as the help target, because this branch
            ' maps no field.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera,
                                          Call_Back:=Sub()
                                                         Dialogo.Exibir(Tela_Raiz,
                                                                        Tela_Em_Si,
                                                                        "Atenção",
                                                                        ex.Message,
                                                                        bTamanho:=Tamanhos_Dialogo_Modal.Pequeno_1LIN_2BTN,
                                                                        Objeto_Ajuda:=objCtrError)
                                                     End Sub)

            Exit Function

        Catch ex As Exception

            ' Any other exception shows its message with no help target.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera,
                                          Call_Back:=Sub()
                                                         Dialogo.Exibir(Tela_Raiz,
                                                                        Tela_Em_Si,
                                                                        "Atenção",
                                                                        ex.Message,
                                                                        bTamanho:=Tamanhos_Dialogo_Modal.Pequeno_1LIN_2BTN,
                                                                        Objeto_Ajuda:=Nothing)
                                                     End Sub)

            Exit Function

        End Try

    End Function
#End Region

#End Region

#End Region

End Class
