' Runs a fiscal-menu action behind a circular wait overlay, but only after gating it on the fiscal
' printer. States listed by the caller skip the printer checks. Otherwise the action is refused
' with a dialog when there is no ECF, no communication or any non-zero printer state. The overlay
' is hidden in a Finally block, so exceptions from the action still propagate once the screen is
' cleared.
Imports S9_Ambiente.Ambiente.Fiscal
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Partial Public Class Menu_Fiscal_Conteudo

    ''' <summary>
    ''' When estados is Nothing or does not contain the current state, nothing is bypassed and the
    ''' printer checks below decide; executar is awaited at most once.
    ''' </summary>
    Private Async Function Executar_Com_ECF(executar As Func(Of Task), estados As Estados()) As Task
        Dim flag As Boolean = estados IsNot Nothing AndAlso estados.Contains(Geral.Instancia.Estado)
        If Not Geral.Instancia.Somente_Cadastro AndAlso flag Then
            Dim espera As New Espera_Circular
            Modulo_Animacoes.Exibir_Tela(espera, _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            Try
                Await executar()
            Finally
                Modulo_Animacoes.Ocultar_Tela(espera, 300, 0, True, Nothing, False, Nothing)
            End Try
            Return
        End If

        ' Ignorar_Verificacoes suppresses only these two messages. For example, Somente_Cadastro
        ' with ignored checks falls through to the non-zero state check below, which always
        ' applies.
        If Not Geral.Ignorar_Verificacoes AndAlso Geral.Instancia.Somente_Cadastro Then
            Dialogo_Modal.Mostrar("Menu Fiscal", "Esta função não está disponível porque não há um ECF conectado.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
            Return
        ElseIf Not Geral.Ignorar_Verificacoes AndAlso Impressora_Fiscal.Instancia.Estado_Impressora = Fiscal_Estado_ECF.SEM_COMUNICACAO Then
            Dialogo_Modal.Mostrar("Menu Fiscal", "Esta função não está disponível porque o ECF está sem comunicação.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
            Return
        End If

        ' Any state other than zero is refused, with the state's value text inserted into the
        ' error message.
        If Impressora_Fiscal.Instancia.Estado_Impressora <> 0 Then
            Dialogo_Modal.Mostrar("Atenção", String.Format(MENSAGEM_ERRO_NAO_PODE_EMITIR_CUPOM,
                                                          Impressora_Fiscal.Instancia.Estado_Impressora_Valor),
                                  Nothing,
                                  Nothing,
                                  Nothing,
                                  False,
                                  "OK",
                                  Tamanhos_Dialogo_Modal.Normal)
            Return
        End If

        Dim espera2 As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(espera2, _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Try
            Await executar()
        Finally
            Modulo_Animacoes.Ocultar_Tela(espera2, 300, 0, True, Nothing, False, Nothing)
        End Try
    End Function

End Class
