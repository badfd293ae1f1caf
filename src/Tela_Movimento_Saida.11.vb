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

    Public Async Function Copiar_Saida_Operacao(Operacao As Operacao) As Task
        If Operacao Is Nothing Then Return

        Dim Animacao As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Animacao, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' Plain copy: not a receipt, and no line is deleted.
        Await Me.Copia_Saida(Operacao.Ordem, False, False)

        ' This is logged even when some items were not imported. In that case the sequence
        ' comes from whichever line is still loaded.
        Me.Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Copiou_para_Workflow,
                        "Copiou Saída. Sequência: " & CStr(Me.Controlador_Movimento.Linha.Sequencia) &
                        " Operação: " & CStr(Operacao.Codigo) & " - " & Operacao.Nome, False, False)

        Modulo_Animacoes.Ocultar_Tela(Animacao, 300, 0, True, Nothing, False, Nothing)
    End Function

    Public Async Function Copia_Saida(Ordem_Operacao As Integer,
                                     Gantir_Mesmos_Itens_OS As Boolean,
                                     Importar_Como_Recebimento As Boolean) As Task

        Me.Controlador_Movimento.Libera_Movimento_Checkout()

        Dim Retorno As Classe_Movimento_Saida_Tela_Saida.Retorno_Copia_Saida =
                Await Me.Controlador_Movimento.Copia_Saida(Ordem_Operacao,
                                                           Importar_Como_Recebimento,
                                                           False,
                                                           Nothing)

        ' Read before the copy is loaded further down. Used as the origin order when the copy
        ' is imported as a receipt.
        Dim Id_Origem As Integer = Me.Controlador_Movimento.Linha.Ordem

        ' If any item failed to import, only the error list is shown. The copy is not loaded,
        ' no origin is set and nothing is deleted.
        If Retorno.Lista_Itens_Nao_Adicionados.Count > 0 Then

            UC_Movimento_Erro_Item_Nao_Importado.Exibir(Retorno.Lista_Itens_Nao_Adicionados, Me.Tela_Raiz, Me.Tela_Em_Si, "Itens não importados", Me.Retorna_Objeto_Foco_Aba_Atual())
        Else
            If Importar_Como_Recebimento Then

                'Coloca o Numero da transferencia para as duas telas

                Dim Movimento_Origem As New Movimento_Origem
                Movimento_Origem.Ordem_Origem = Id_Origem
                Movimento_Origem.Tipo = CStr(S9_Ambiente.Enumerador.Operacao_Saida.Receber.Ler_Codigo())
                Retorno.Movimento.Linha.NMovimento_Origem = Movimento_Origem

                If Gantir_Mesmos_Itens_OS Then

                    ' Runs before Carregar_Copia_Movimento, so it acts on the line that was
                    ' current before the copy replaces it.
                    Await Me.Controlador_Movimento.Excluir_Linha_Atual(False)

                End If
            End If

            'carregar novo movimento
            Me.Carregar_Copia_Movimento(Retorno.Movimento)
            ' Runs after the copy is loaded, so the item defaults come from the new movement's
            ' price table and sellers.
            Me.Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Me.Controlador_Movimento.Linha.Ordem_Tabela_Preco,
                                                                                Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem,
                                                                                Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Vendedor2,
                                                                                0,
                                                                                Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo,
                                                                                Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido,
                                                                                Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem,
                                                                                Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Apelido,
                                                                                0,
                                                                                "")

            If Importar_Como_Recebimento Then

                ' Zero means no budget was generated for items without stock.
                If Retorno.Sequencia_Nova_OS > 0 Then
                    Me.Exibir_Dialogo("Novo Orçamento", "Novo orçamento gerado com os produtos sem estoque. Sequência " & CStr(Retorno.Sequencia_Nova_OS), Me.Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                    Me.Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Copiou_para_Workflow, "Novo orçamento gerado com os produtos. Sequência " & CStr(Retorno.Sequencia_Nova_OS), False, True)
                End If

            End If

        End If

    End Function

    Public Async Function Mostra_Ordens_Importadas() As Task
        Dim Mensagem As String = ""
        Dim Animacao As New Espera_Circular

        Await Modulo_Animacoes.Exibir_TelaAsync(Animacao, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)

        Try
            Dim Ordens_Importadas As IEnumerable(Of Integer) = Await Me.Controlador_Movimento.Retornar_Numero_OS_Ja_Importada()

            ' The animation is hidden before the message is built, so the dialog below never
            ' appears behind it.
            Await Modulo_Animacoes.Ocultar_TelaAsync(Animacao, 300, 0, True, False, Nothing)

            ' A Nothing result and an empty result both produce the "none imported" message.
            If Ordens_Importadas IsNot Nothing AndAlso Ordens_Importadas.Any() Then
                Mensagem = "Ordens de Serviço importadas:" & vbCrLf & vbCrLf
                Mensagem &= String.Join(", ", Ordens_Importadas.Select(AddressOf ToOrderText))
            Else
                Mensagem = "Nenhum Ordem de Serviço importada até o momento."
            End If
        Catch ex As Exception
            ' Errors are shown in the same dialog instead of being rethrown.
            Mensagem = Funcoes.Monta_String_Excecoes(ex)
        End Try

        Await Dialogo.ExibirAsync(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "",
                                  Tamanhos_Dialogo_Modal.Medio, Nothing, Me.Retorna_Objeto_Foco_Aba_Atual(), "",
                                  System.Windows.TextAlignment.Center, False, True, False)
    End Function

    ''' <summary>
    ''' Because this is Shadows, a caller holding a MovementScreenBase reference reaches the
    ''' base method and gets no Boolean.
    ''' </summary>
    Public Shadows Async Function Enviar_NFCe() As Task(Of Boolean)
        Await CType(Me, MovementScreenBase).Enviar_NFCe()

        ' Model 65 (NFC-e) counts as sent only if it has an authorization protocol. AndAlso
        ' skips Resumo_Documento when there is no document.
        Return Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("65") AndAlso
               Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Protocolo_Autorizacao <> ""
    End Function

    Public Shadows Async Function Enviar_SAT() As Task(Of Boolean)
        Await CType(Me, MovementScreenBase).Enviar_SAT()

        ' For model 59 (SAT), only situation "A" is treated as authorized.
        Return Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("59") AndAlso
               Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("59").Situacao = "A"
    End Function

    Public Async Function Imprime_Relatorio_TEF(Comprovante As Object) As Task
        Relatorio.Abrir1(New Relatorio_TEF(Comprovante), True, False, Classe_Configuracao_Impressoras.Impressoes.TEF, Nothing, Nothing, "Shop Control 9", False)
        ' Abrir1 runs synchronously. The yield only gives this Async method something to
        ' await.
        Await Task.Yield()
    End Function

End Class
