' Guards the switch of a sale header into item-adding mode. Before the base class takes over, it
' checks printer communication. While no coupon is open, it also checks the configured series and,
' when enabled, the printer clock. It refuses once the coupon is totalized. SAT sales and ECF
' returns skip all of these checks and go straight to the base step.
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Partial Public Class UC_Movimento_Prod_Serv_Cabecalho_Saida_ECF_Fiscal
    Inherits UC_Movimento_Prod_Serv_Cabecalho_Saida_Fiscal

    ''' <summary>
    ''' Adicionando is set before the checks and reset only after the base step completes.
    ''' </summary>
    Protected Overrides Async Function Mudando_Para_Adicionando() As Task
        Adicionando = True
        ' The operation type is parsed three times into the same enum, each time with False as the
        ' second argument. For example, a SAT line makes the first term False, so the whole block
        ' is skipped and the flow goes straight to the base step.
        If Not (Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao, False) =
            Operacao_Saida.SAT) And Not (Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao, False) =
            Operacao_Saida.Devolucao_Venda_ECF) And Not (Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao, False) =
            Operacao_Saida.Devolucao_Cliente_ECF) Then
            ' A printer already marked as without communication blocks adding at once, without
            ' querying anything else.
            If Impressora_Fiscal.Instancia.Estado_Impressora = Fiscal_Estado_ECF.SEM_COMUNICACAO Then
                Dialogo_Modal.Mostrar(S9_Ambiente.Ambiente.Sistema.Instancia.Versao,
                                      "O ECF está sem comunicação.",
                                      Nothing,
                                      Nothing,
                                      Nothing,
                                      False,
                                      "OK",
                                      Tamanhos_Dialogo_Modal.Normal)
                Exit Function
            Else
                Try
                    ' Series and clock are checked only when no coupon is open; items added to an
                    ' already open coupon skip these checks.
                    If Not Impressora_Fiscal.Instancia.Cupom_Aberto Then

                        Try
                            Classe_Fiscal_Verificacoes.Verifica_Serie_Configurada_e_Atual()
                        Catch ex As Exception
                            Dialogo_Modal.Mostrar(S9_Ambiente.Ambiente.Sistema.Instancia.Versao,
                                                          ex.Message & vbNewLine & "Por favor, verifique.",
                                                          Nothing,
                                                          Nothing,
                                                          Nothing,
                                                          False,
                                                          "OK",
                                                          Tamanhos_Dialogo_Modal.Normal)
                            ' Marking the printer as without communication makes later attempts
                            ' stop at the communication check above, until something else changes
                            ' the state.
                            Impressora_Fiscal.Instancia.Estado_Impressora = Fiscal_Estado_ECF.SEM_COMUNICACAO
                            Exit Function
                        End Try

                        ' The clock check runs only when the general configuration enables it. Its
                        ' exceptions fall to the outer handler, which shows the message and
                        ' aborts.
                        If (New Classe_Configuracoes_Gerais).VALIDACAO_HORARIO_ECF Then
                            Classe_Fiscal_Verificacoes.Verifica_Data_Impressora()
                        End If
                    End If


                Catch ex As Exception
                    Dialogo_Modal.Mostrar(S9_Ambiente.Ambiente.Sistema.Instancia.Versao,
                                                          ex.Message & vbNewLine & "Por favor, verifique.",
                                                          Nothing,
                                                          Nothing,
                                                          Nothing,
                                                          False,
                                                          "OK",
                                                          Tamanhos_Dialogo_Modal.Normal)
                    Exit Function
                End Try

            End If


            ' This check runs even after the printer checks pass. A totalized coupon accepts no
            ' more items, and the dialog receives the current tab's focus object.
            If Controlador_Movimento.Cupom_Totalizado Then
                Dialogo_Modal.Mostrar("Atenção",
                                      "O cupom já foi totalizado. Não é possível lançar novos itens.",
                                      Tela_Pai.Retorna_Objeto_Foco_Aba_Atual(), Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
                Exit Function
            End If

        End If
        Await MyBase.Mudando_Para_Adicionando()
        Adicionando = False


        ' After the base step, UpdateTarget pulls the current bound source values into the product
        ' search box and name text.
        Me.Busca_ProdServ.GetBindingExpression(TextBox.TextProperty).UpdateTarget()
        Texto_Nome_ProdServ.GetBindingExpression(TextBlock.TextProperty).UpdateTarget()

    End Function
End Class
