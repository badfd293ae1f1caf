' Handles saving and leaving the account entry screen, which works for either payable or
' receivable accounts. When the save button asks for validation, the handler checks the user's
' permission, can record the row's old values, saves through the controller and restarts the
' change checker. It then writes a summary log and, if the branch asks for it, a field-by-field
' log. Validation and permission exceptions raised during the save are mapped to the field they
' name; that field gets the message and becomes the focus target of a warning dialog. Leaving the
' screen first asks whether to discard unsaved changes.
Imports S9_Classes

Partial Public Class AccountEntryScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel


#Region "Gravar"

    ''' <summary>
    ''' Tells the save button through e.Ocorreu_Erro whether the save failed; the flag is set to
    ''' True first so the permission exit and every catch count as failure.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Default focus targets are B_Novo for the dialog and UC_Geral as the panel for the slider
        ' menu; the catch branches replace them when a known field is named.
        Dim Objeto_Foco As JaltaRioControls.IJaltaRioControleBasico = Nothing
        Dim Objeto_Foco_Dialogo As System.Windows.UIElement = Nothing
        ' Left unset on success; only the catch branches build a dialog, and the last line checks
        ' for one before wiring its close handler.
        Dim Dialogo As S9_Funcoes.Dialogo
        Dim Novo As Boolean = False

        Objeto_Foco = B_Novo
        Objeto_Foco_Dialogo = UC_Geral

        e.Ocorreu_Erro = True

        ' The permission checked depends on two things: the payable or receivable type picks the
        ' security function name, and an Ordem of 0 (a row never saved) asks for Incluir instead
        ' of Alterar. If the check fails, the handler exits with the error flag still True.
        If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, If(Controlador.Tipo_RecPag = S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Pagar, "Lancamento_Contas_Pagar", "Lancamento_Contas_Receber"), If(Controlador.Linha.Ordem = 0, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar, "", True) = False Then Exit Sub

        Try

            ' Read once, so the snapshot taken before the save and the detailed log written after
            ' it follow the same setting.
            Dim Gravar_Log_Detalhado As Boolean = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado

            Dim Log_Detalhado As New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado

            If Gravar_Log_Detalhado Then

                ' The old values must be recorded before Gravar_Linha, while the change tracker
                ' still holds the state before the save; the detailed log later compares against
                ' this record.
                Log_Detalhado.Registrar_Valores_Antigos(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)

            End If

            ' Read before Gravar_Linha, because the save is the step that persists a new row; the
            ' result chooses between the "Gravou" and "Alterou" summary logs.
            Novo = Controlador.Linha.Ordem = 0

            Controlador.Gravar_Linha()
            ' Restarting the checker after the save makes the saved state the baseline, so
            ' B_Voltar_Click warns only about changes made after this point.
            _DChecker.Start()

            ' Reached only if Gravar_Linha did not throw; focus then returns to B_Novo.
            e.Ocorreu_Erro = False
            e.Objeto_Foco = B_Novo

            If Novo Then

                ' The label switches between supplier and customer by _Tela_Enum. The value uses
                ' the culture's separators: 1234567.5 becomes 1,234,567.50 with invariant-style
                ' separators, and 0 becomes 0.00 because of the trailing zeros in the pattern.
                Dim LogStr As String = "Gravou a conta. Filial: " & Controlador.Detalhe_Filial.Valor_Chave & ". Descrição: " & Controlador.Linha.Descricao & If(_Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Contas_Pagar, ". Fornecedor: ", ". Cliente: ") & Controlador.Detalhe_Cli_For.Valor_Chave & ". Valor: " & Format(Controlador.Linha.Valor_Base, "###,###,##0.00")
                ' The log screen is chosen by the same _Tela_Enum test, so payable saves are
                ' logged under Financeiro_Conta_Pagar and all others under
                ' Financeiro_Conta_Receber.
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, If(_Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Contas_Pagar, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro_Conta_Pagar, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro_Conta_Receber), S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Gravar, LogStr)

            Else

                ' Same text as for a new row, but it starts with "Alterou" and is logged with the
                ' Alterar action.
                Dim LogStr As String = "Alterou a conta. Filial: " & Controlador.Detalhe_Filial.Valor_Chave & ". Descrição: " & Controlador.Linha.Descricao & If(_Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Contas_Pagar, ". Fornecedor: ", ". Cliente: ") & Controlador.Detalhe_Cli_For.Valor_Chave & ". Valor: " & Format(Controlador.Linha.Valor_Base, "###,###,##0.00")
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, If(_Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Contas_Pagar, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro_Conta_Pagar, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro_Conta_Receber), S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Alterar, LogStr)

            End If

            If Gravar_Log_Detalhado Then

                ' Each entry pairs a row property name (Nome_Campo_Comparar), which must match the
                ' row's property exactly, with the label written to the log
                ' (Nome_Campo_Apresentar).
                Dim Log As List(Of S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                Log = New List(Of S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Valor_Base", .Nome_Campo_Apresentar = "Valor Base"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Valor_Quitado", .Nome_Campo_Apresentar = "Valor Quitado"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Valor_Total", .Nome_Campo_Apresentar = "Valor Total"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Situacao", .Nome_Campo_Apresentar = "Situação"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Filial", .Nome_Campo_Apresentar = "Ordem da Filial"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Caixa", .Nome_Campo_Apresentar = "Ordem do Caixa"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Cli_For", .Nome_Campo_Apresentar = "Ordem Cliente / Fornecedor"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Conta_Bancaria", .Nome_Campo_Apresentar = "Ordem da Conta Bancária"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Filial_Quitacao", .Nome_Campo_Apresentar = "Ordem da Filial de Quitação"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Movimento_Gerado", .Nome_Campo_Apresentar = "Ordem do Movimento"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Movimento_Prod_Serv", .Nome_Campo_Apresentar = "Ordem de Movimentação do Produto / Serviço"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Pai", .Nome_Campo_Apresentar = "Ordem de Origem"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Renegociado_Agrupado", .Nome_Campo_Apresentar = "Ordem de Renegociação"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Vendedor1", .Nome_Campo_Apresentar = "Ordem do Vendedor 1"})
                Log.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Vendedor2", .Nome_Campo_Apresentar = "Ordem do Vendedor 2"})

                ' The description suffix carries the row's Ordem as read after the save.
                Log_Detalhado.Gravar_Log_Detalhado(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Financeiro, Tela_Enum, Log, " Registro " & Controlador.Linha.Ordem)

            End If

            ' Refreshes the billing information once the save and logs have finished.
            Carregar_Informacoes_Cobranca()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            Dim Mensagem_Erro As String = ex.Message
            ' Nome_Campo holds the field's display label, with accents and abbreviations such as
            ' "Tipo Parcelam.". A label not listed here leaves the focus on B_Novo, so only the
            ' dialog shows the message.
            Select Case ex.Nome_Campo

                Case "Filial"
                    Objeto_Foco = UC_Geral.Filial
                    UC_Geral.Filial.Mensagem_Erro = Mensagem_Erro

                Case "Caixa"
                    Objeto_Foco = UC_Geral.Caixa
                    UC_Geral.Caixa.Mensagem_Erro = Mensagem_Erro

                ' Both labels go to the same control, which serves as client or supplier depending
                ' on the screen type.
                Case "Cliente", "Fornecedor"
                    Objeto_Foco = UC_Geral.Cliente
                    UC_Geral.Cliente.Mensagem_Erro = Mensagem_Erro

                Case "Tipo Parcelam."
                    Objeto_Foco = UC_Geral.Tipo_Parc
                    UC_Geral.Tipo_Parc.Mensagem_Erro = Mensagem_Erro

                Case "Emissão"
                    Objeto_Foco = UC_Geral.Data_Emissao
                    UC_Geral.Data_Emissao.Mensagem_Erro = Mensagem_Erro

                Case "Vencimento"
                    Objeto_Foco = UC_Geral.Data_Vencimento
                    UC_Geral.Data_Vencimento.Mensagem_Erro = Mensagem_Erro

                Case "Plano 3"
                    Objeto_Foco = UC_Geral.Plano3
                    UC_Geral.Plano3.Mensagem_Erro = Mensagem_Erro

                Case "Descrição"
                    Objeto_Foco = UC_Geral.Descricao
                    UC_Geral.Descricao.Mensagem_Erro = Mensagem_Erro

                Case "Conta Bancária"
                    Objeto_Foco = UC_Geral.Conta_Busca
                    UC_Geral.Conta_Busca.Mensagem_Erro = Mensagem_Erro

                Case "Desconto"
                    Objeto_Foco = UC_Geral.Valor_Desc
                    UC_Geral.Valor_Desc.Mensagem_Erro = Mensagem_Erro

                Case "Valor"
                    Objeto_Foco = UC_Geral.Valor_Valor
                    UC_Geral.Valor_Valor.Mensagem_Erro = Mensagem_Erro

                Case "Cartão"
                    Objeto_Foco = UC_Geral.Cartao_Busca
                    UC_Geral.Cartao_Busca.Mensagem_Erro = Mensagem_Erro

                Case "Recebido em", "Pago em"
                    Objeto_Foco = UC_Geral.Data_Quitacao
                    UC_Geral.Data_Quitacao.Mensagem_Erro = Mensagem_Erro

                ' This field is on UC_Adicional rather than UC_Geral, so the panel to select
                ' changes as well as the control.
                Case "Cheque de Terceiro"
                    Objeto_Foco = UC_Adicional.Nome_Cheque_Terceiro
                    Objeto_Foco_Dialogo = UC_Adicional
                    UC_Adicional.Nome_Cheque_Terceiro.Mensagem_Erro = Mensagem_Erro

            End Select

            ' Only this catch changes the slider panel; it brings the panel that holds the failing
            ' field into view before the dialog opens.
            Slider_Menu.Seleciona_UserControl(Objeto_Foco_Dialogo)
            Dialogo = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, False, "", True, False)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto

            ' The situation cases set Mensagem_Atencao, a warning state, rather than Mensagem_Erro
            ' as the card case and the other catches do.
            Select Case ex.Nome_Campo

                Case "Situação Custodiado", "Situação Descontado"
                    Objeto_Foco = UC_Geral.Situacao
                    UC_Geral.Situacao.Mensagem_Atencao = ex.Message

                Case "Cartão"
                    Objeto_Foco = UC_Geral.Cartao_Busca
                    UC_Geral.Cartao_Busca.Mensagem_Erro = ex.Message

            End Select

            Dialogo = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, False, "", True, False)

        Catch ex As S9_Excecao.Excecoes.Validacao.Valor_Fora_Limites

            ' Only the "Valor" field is mapped; a limit failure on any other field keeps the
            ' default focus.
            If ex.Campo = "Valor" Then

                Objeto_Foco = UC_Geral.Valor_Valor
                UC_Geral.Valor_Valor.Mensagem_Erro = ex.Message

            End If

            Dialogo = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, False, "", True, False)

        Catch ex As S9_Excecao.Excecoes.Permissao.Funcionario_Acao_Nao_Permitada

            ' Permission failures name fields by internal codes such as "Cli_For" and "Emissao",
            ' not by the display labels used by the validation exceptions.
            If ex.Campo = "Filial" Then

                Objeto_Foco = UC_Geral.Filial
                UC_Geral.Filial.Mensagem_Erro = ex.Message

            ElseIf ex.Campo = "Cli_For" Then

                Objeto_Foco = UC_Geral.Cliente
                UC_Geral.Cliente.Mensagem_Erro = ex.Message

            ElseIf ex.Campo = "Emissao" Then

                Objeto_Foco = UC_Geral.Data_Emissao
                UC_Geral.Data_Emissao.Mensagem_Erro = ex.Message

            ElseIf ex.Campo = "Vencimento" Then

                Objeto_Foco = UC_Geral.Data_Vencimento
                UC_Geral.Data_Vencimento.Mensagem_Erro = ex.Message

            ElseIf ex.Campo = "Plano" Then

                Objeto_Foco = UC_Geral.Plano3
                UC_Geral.Plano3.Mensagem_Erro = ex.Message

            ElseIf ex.Campo = "Tipo" Then

                Objeto_Foco = UC_Geral.Combo_Tipo_Conta
                UC_Geral.Combo_Tipo_Conta.Mensagem_Erro = ex.Message

            ElseIf ex.Campo = "Boleto" Then

                Objeto_Foco = UC_Geral.Banco_Busca
                UC_Geral.Banco_Busca.Mensagem_Erro = ex.Message

            End If

            Dialogo = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, False, "", True, False)

        Catch ex As Exception

            ' Any other exception shows only its message, with focus on the default B_Novo.
            Dialogo = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Foco, False, "", True, False)

        End Try

        ' The close handler is attached only when a catch built a dialog; closing the dialog then
        ' moves focus to the Objeto_Foco it was given.
        If Dialogo IsNot Nothing Then AddHandler Dialogo.Dialogo_Concluido, AddressOf Dialogo_Concluido

    End Sub

#End Region

    ''' <summary>The warning of a failed save was closed: the field it names takes the focus for the correction.</summary>
    Private Sub Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs)
        If Dialogo.Retorno_Foco IsNot Nothing Then Dialogo.Retorno_Foco.Focus()
    End Sub

#Region "Sair"

    ''' <summary>
    ''' Leaves the screen only if the checker reports no unsaved changes since the last save, or the
    ''' user confirms discarding them.
    ''' </summary>
    Private Sub B_Voltar_Click()

        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Hides the screen with the animation helper; nothing is saved on this path.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

#End Region


End Class
