' Checks, screens and logging for issuing fiscal documents (NF-e, NFC-e, CF-e SAT) from the
' outgoing-movement screen, plus ticket printing and saving consumer-note data. The overridden
' Verificar_* checks report a refusal by throwing an exception whose message names the blocking
' rule, so checking stops at the first rule that fails. Almost all state is read through
' Controlador_Movimento: its Linha (the current movement), the selected operation's Linha, and its
' configuration and permission objects. The ITEF_Envio_Nota members send NFC-e and SAT through one
' helper, which re-reads the movement's fiscal documents and reports whether the requested model
' now exists.
Imports System.Windows.Controls
Imports S9_Ambiente

Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements S9_Classes.ITEF_Envio_Nota

#Region "Verificações Antes de Enviar NFE/CFE/NFCe/SAT"
    ''' <summary>
    ''' Base checks run first; then, when the screen setting is on, a movement with neither stock
    ''' nor financial effectuation is refused. Either flag alone is enough to pass.
    ''' </summary>
    Protected Overrides Sub Verificar_Configuracoes_NFe()
        MyBase.Verificar_Configuracoes_NFe()

        If Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_EMISSAO_NOTA_ANTES_EFETIVAR AndAlso Not Controlador_Movimento.Linha.Efetivado_Estoque AndAlso Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Throw New Exception("Esta tela está configurada para não emitir nota sem efetivar.")
        End If

    End Sub

    ''' <summary>
    ''' Rules are checked in order: the operation allows notes, the operation's effectuation
    ''' requirement, the user's permission, then the printed-coupon setting. The first one that
    ''' fails throws, and the later ones are not evaluated.
    ''' </summary>
    Protected Overrides Sub Verificar_Permissao_Enviar_NFe()
        If Not Controlador_Movimento.Controlador_Operacoes.Linha.Permite_Nota Then
            Throw New Exception("A operação selecionada está configurada para não permitir emissão de nota fiscal.")
        End If

        ' Example: with Movimento_Efetivado True, Efetivado_Estoque False and Efetivado_Financeiro
        ' True, the Not(...OrElse...) is False, so the check passes. Only a movement with neither
        ' flag set is refused.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Movimento_Efetivado AndAlso Not (Controlador_Movimento.Linha.Efetivado_Estoque OrElse Controlador_Movimento.Linha.Efetivado_Financeiro) Then
            Throw New Exception("A operação selecionada está configurada para não permitir emissão de nota fiscal sem antes efetivar.")
        End If

        ' The same message text goes to the permission check and to the exception. A False result
        ' becomes an exception naming the current user's Apelido.
        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_VENDAS_PODE_ENVIAR_NFE("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar NF-e.") Then
            Throw New Exception("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar NF-e.")
        End If


        ' A movement that already has a fiscal coupon may only get an NF-e when
        ' ENVIAR_NFE_COM_CUPOM_IMPRESSO is enabled.
        If Controlador_Movimento.Linha_Tem_Cupom AndAlso Not Controlador_Movimento.Configuracoes_Movimento.ENVIAR_NFE_COM_CUPOM_IMPRESSO Then
            Throw New Exception("A tela está configurada para não permitir enviar NF-e de saídas com Cupom Fiscal impresso.")
        End If

    End Sub

    ''' <summary>
    ''' Cancelling checks only the user's permission. It has no operation or effectuation rule.
    ''' </summary>
    Protected Overrides Sub Verificar_Permissao_Cancelar_NFe()
        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_CANCELAR_NFE("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cancelar NF-e.") Then
            Throw New Exception("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cancelar NF-e.")
        End If
    End Sub

    ''' <summary>
    ''' Uses the same first three rules as NF-e, with the NFC-e permission and no printed-coupon
    ''' rule.
    ''' </summary>
    Protected Overrides Sub Verificar_Permissao_Enviar_NFCe()
        If Not Controlador_Movimento.Controlador_Operacoes.Linha.Permite_Nota Then
            Throw New Exception("A operação selecionada está configurada para não permitir emissão de nota fiscal.")
        End If

        If Controlador_Movimento.Controlador_Operacoes.Linha.Movimento_Efetivado AndAlso Not (Controlador_Movimento.Linha.Efetivado_Estoque OrElse Controlador_Movimento.Linha.Efetivado_Financeiro) Then
            Throw New Exception("A operação selecionada está configurada para não permitir emissão de nota fiscal sem antes efetivar.")
        End If

        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_ENVIAR_NFCE("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar NFC-e.") Then
            Throw New Exception("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar NFC-e.")
        End If
    End Sub

    ''' <summary>
    ''' Uses the same three-rule pattern with the SAT permission. Unlike the others it is not an
    ''' override, and its messages say "documento fiscal".
    ''' </summary>
    Protected Sub Verificar_Permissao_Enviar_CFE_SAT()
        If Not Controlador_Movimento.Controlador_Operacoes.Linha.Permite_Nota Then
            Throw New Exception("A operação selecionada está configurada para não permitir emissão de documento fiscal.")
        End If

        If Controlador_Movimento.Controlador_Operacoes.Linha.Movimento_Efetivado AndAlso Not (Controlador_Movimento.Linha.Efetivado_Estoque OrElse Controlador_Movimento.Linha.Efetivado_Financeiro) Then
            Throw New Exception("A operação selecionada está configurada para não permitir emissão de documento fiscal sem antes efetivar.")
        End If

        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_ENVIAR_SAT("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar CFe-SAT.") Then
            Throw New Exception("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar CFe-SAT.")
        End If
    End Sub
#End Region
#Region "Enviar NF-e Ajuste/Referenciadas"
    ''' <summary>
    ''' Returns False instead of throwing. The permission is only consulted on the VENDA screen
    ''' type; any other screen type always gets True.
    ''' </summary>
    Protected Function Verificar_Permissao_Nota_Fiscal_Referenciada_Ajuste() As Boolean
        If Controlador_Movimento.Tipo_Tela = S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.VENDA AndAlso Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_ENVIAR_NFE_REFERENCIADA("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "'  não tem permissão para enviar NF-e Referenciada/Ajuste.") Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Opened by mouse-up on the adjustment information element, with no callback to run on close.
    ''' </summary>
    Private Sub Informacoes_Nota_Fiscal_Referenciada_Ajuste_MouseUp() Handles Informacoes_Nota_Fiscal_Ajuste.MouseUp
        Chamar_Tela_Nota_Fiscal_Referenciada(Nothing)
    End Sub

    ''' <summary>
    ''' Three mutually exclusive cases: an unsaved movement, an offline database, or a missing
    ''' permission each show a dialog and stop. Only when all three pass does the screen get
    ''' prepared and opened.
    ''' </summary>
    Private Sub Chamar_Tela_Nota_Fiscal_Referenciada(Callback_Ao_Finalizar As Action)
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)

        ElseIf Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção", "Não será possível referenciar uma nota quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)

        Else
            Dim Permissao_Ambos As Boolean = Verificar_Permissao_Nota_Fiscal_Referenciada_Ajuste()

            If Not Permissao_Ambos Then
                Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar NF-e Referenciada/Ajuste.", Nothing, False, Nothing)
            Else

                ' The referenced-documents controller gets this movement's Ordem before the
                ' control is built. The control receives the same Controlador_Movimento.
                Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Ordem_Movimento = Controlador_Movimento.Linha.Ordem
                ' Finalidade follows the operation type: a supplier return or a stock adjustment
                ' becomes NFE_AJUSTE, and any other type becomes NFE_REFERENCIADA. The operation's
                ' Tipo is compared against the codes read from the enumerators.
                If New String() { _
                    JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.SAIDA_DEVOLUCAO_FORNECEDOR), _
                    JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.SAIDA_AJUSTE_ESTOQUE)}.Contains(Controlador_Movimento.Controlador_Operacoes.Linha.Tipo) Then
                    Controlador_Movimento.Linha.Finalidade = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Finalidade_NFe.NFE_AJUSTE)
                Else
                    Controlador_Movimento.Linha.Finalidade = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Finalidade_NFe.NFE_REFERENCIADA)
                End If

                Dim Documentos_Fiscais_Referenciados_Ambos As New UC_Movimento_Documentos_Fiscais_Referenciadas(Controlador_Movimento,
                                                                                                                 Tela_Raiz,
                                                                                                                 Tela_Em_Si,
                                                                                                                 UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)

                ' The callback is attached to the control's Fechou event so the caller can
                ' continue after the screen closes. The mouse-up path passes Nothing, so nothing
                ' is attached there.
                If Callback_Ao_Finalizar IsNot Nothing Then
                    AddHandler Documentos_Fiscais_Referenciados_Ambos.Fechou, AddressOf Callback_Ao_Finalizar.Invoke
                End If

                S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Documentos_Fiscais_Referenciados_Ambos, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                ' The log is written right after the screen is shown. It records only that the
                ' screen was opened, not that a note was sent.
                Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.ACAO_ENVIAR_NOTA_REFERENCIADA,
                             "Abriu Tela de Enviar NF-e Referenciada/Ajuste", True, True)
            End If
        End If
    End Sub

#End Region

#Region "Ticket"
    ''' <summary>
    ''' When the setting forbids tickets before effectuation and neither flag is set, a dialog is
    ''' shown with Acao_Apos_Ticket as its action, and base printing is skipped. Otherwise the
    ''' observations screen may be shown first, then the base print runs.
    ''' </summary>
    Protected Overrides Sub Chamar_Imprimir_Ticket()

        If Controlador_Movimento.Configuracoes_Movimento.NAO_PERMITE_IMPRESSAO_TICKET_ANTES_EFETIVAR AndAlso Not Controlador_Movimento.Linha.Efetivado_Estoque AndAlso Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "A tela está configurada para não permitir a impressão de ticket sem antes efetivar a Saída.", Retorna_Objeto_Foco_Aba_Atual, False, Acao_Apos_Ticket)
            Exit Sub
        End If

        If Controlador_Movimento.Controlador_Operacoes.Linha.Mostrar_Tela_Ticket Then
            Exibir_Tela_Observacoes(Controlador_Movimento)
        End If

        MyBase.Chamar_Imprimir_Ticket()
    End Sub
#End Region

#Region "CheckDirty"

#Region "Nota Consumidor"
    Private Sub Tela_Movimento_Saida_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value for this instance across calls. Since WPF can raise
        ' Loaded more than once, this makes sure the dirty checker is created and started only
        ' once.
        Static _isInitialized As Boolean = False

        If _isInitialized Then
            Exit Sub
        End If

        _isInitialized = True

        ' The checker watches the consumer-note grid. Its DirtyChanged event drives whether the
        ' save button is enabled.
        _DChecker_Dados_Nota_Consumidor = New S9_DirtyChecker.DirtyChecker
        _DChecker_Dados_Nota_Consumidor.Container = Grid_Externo_Nota_Ao_Consumidor
        _DChecker_Dados_Nota_Consumidor.Start()
    End Sub

    Private Sub _DChecker_Dados_Nota_Consumidor_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker_Dados_Nota_Consumidor.DirtyChanged
        ' The save button is enabled only while the consumer-note fields differ from what the
        ' checker last recorded.
        B_Gravar_Nota_Consumidor.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Nota_Consumidor_Click(sender As Object, e As Windows.RoutedEventArgs) Handles B_Gravar_Nota_Consumidor.Click
        ' Error messages on all six fields are cleared before validating, so only this attempt's
        ' errors are shown.
        NFe_Entrada_Chave.Mensagem_Erro = ""
        Numero_NFe_Entrada.Mensagem_Erro = ""
        Data_Nota_Consumidor.Mensagem_Erro = ""
        Serie_Consumidor.Mensagem_Erro = ""
        SubSerie_Consumidor.Mensagem_Erro = ""
        Nota_Consumidor.Mensagem_Erro = ""

        Dim Erro As String = ""

        ' Whatever the error, focus returns to B_Gravar_Nota after the dialog, not to the
        ' consumer-note button.
        Dim Objeto_Foco As Control = B_Gravar_Nota

        Try
            ' Validation runs before saving. A validation exception skips saving, restarting the
            ' checker and logging.
            Controlador_Movimento.Validar_Dados_Nota_Consumidor()
            Controlador_Movimento.Gravar_Dados_Nota_Consumidor()
            ' After a successful save, Start is called again, as in Loaded.
            _DChecker_Dados_Nota_Consumidor.Start()
            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.ACAO_ENVIAR_NOTA_REFERENCIADA, "Gravou Nota Consumidor", True, True)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Erro = ex.Message

            ' Nome_Campo is mapped to the matching field. Field names not listed here, such as the
            ' key or number fields, get only the dialog.
            Select Case ex.Nome_Campo
                Case "Data Emissão Consumidor"
                    Data_Nota_Consumidor.Mensagem_Erro = ex.Message

                Case "Série Consumidor"
                    Serie_Consumidor.Mensagem_Erro = ex.Message

                Case "SubSérie Consumidor"
                    SubSerie_Consumidor.Mensagem_Erro = ex.Message

                Case "Nota Consumidor"
                    Nota_Consumidor.Mensagem_Erro = ex.Message

            End Select

        Catch ex As Exception
            ' Any other failure has no field to mark, so its message appears only in the dialog.
            Erro = ex.Message
        End Try

        ' The dialog appears only when some message was captured. An exception with an empty
        ' message shows nothing.
        If Not String.IsNullOrEmpty(Erro) Then
            Exibir_Dialogo("Atenção", Erro, Objeto_Foco, False, Nothing)
        End If

    End Sub
#End Region

#End Region

    ''' <summary>
    ''' The deletion log records Ordem, Sequencia, operation type, total with discount and both
    ''' effectuation flags. IIf turns each flag into "Sim" or "Não".
    ''' </summary>
    Protected Overrides Sub Gravar_Log_Apagar()
        Dim Texto As String = "Ordem:" & Controlador_Movimento.Linha.Ordem & " Seq.:" & Controlador_Movimento.Linha.Sequencia _
             & " Tipo:" & Controlador_Movimento.Linha.Tipo_Operacao & " Valor:" & Controlador_Movimento.Linha.Preco_Total_Com_Desconto_Somado _
             & " Efetivado Estoque:" & IIf(Controlador_Movimento.Linha.Efetivado_Estoque = True, "Sim", "Não") _
             & " Efetivado Financeiro:" & IIf(Controlador_Movimento.Linha.Efetivado_Financeiro = True, "Sim", "Não")

        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Vendas,
                                 S9_Classe_Dados.Util.Log.Enum.Telas.Movimento_Saida,
                                 S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Apagar,
                                 Texto)
    End Sub

    Protected Overrides Sub Depois_Calcula_Acrescimo_Desconto()
        ' Item commissions are recalculated before the base follow-up runs, since they depend on
        ' the changed surcharge or discount.
        Controlador_Movimento.Controlador_Itens.Recalcular_Comissao_Itens()
        MyBase.Depois_Calcula_Acrescimo_Desconto()
    End Sub

    Public Overrides Sub Grava_Log_Gravar()
        ' The freight in the log is the sum of two values, Frete_Valor_Somado plus
        ' Frete_Valor_Separado_Somado. For example, 10 and 5 are logged as 15.
        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.SEM_ACAO, "Saída gravada. Seq.:" & Controlador_Movimento.Linha.Sequencia _
             & " Total do Movimento :" & Controlador_Movimento.Linha.Preco_Final_Somado _
             & " $Produtos: " & Controlador_Movimento.Linha.Preco_Total_Prod _
             & " $Serviços: " & Controlador_Movimento.Linha.Preco_Total_Serv _
             & " $Troca: " & Controlador_Movimento.Valor_Total_Produtos_Trocados _
             & " $Frete: " & (Controlador_Movimento.Linha.Frete_Valor_Somado + Controlador_Movimento.Linha.Frete_Valor_Separado_Somado), False, False)

    End Sub

#Region "Envio NFCe"
    ''' <summary>
    ''' Sends the sale's NFC-e (model 65) through its send screen, or opens the CF-e SAT send (model
    ''' 59); True when the sale then holds the document of the model.
    ''' </summary>
    Private Async Function Enviar_NFe_CFe_Async(Modelo As S9_Classe_Dados.Nota_Fiscal.Modelo_NF_Enum) As Task(Of Boolean)
        ' Model 65 awaits the base NFC-e send. Any other model calls Chamar_Enviar_SAT, which is
        ' not awaited.
        If Modelo = S9_Classe_Dados.Nota_Fiscal.Modelo_NF_Enum.NF_MODELO_65 Then
            Await MyBase.Enviar_NFCe()
        Else
            Chamar_Enviar_SAT()
        End If
        ' Fiscal documents are re-read for this movement's Ordem so Tem_Documento sees the result
        ' of the send. The model is passed as its integer value in text form.
        Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
        Return Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento(CInt(Modelo).ToString())
    End Function

    ''' <summary>Prints the card payment receipt (TEF) given.</summary>
    Private Function Mostrar_Comprovante_Async(Comprovante As String) As Task
        ' Returns the printing task unchanged so the caller can await it.
        Return Imprime_Relatorio_TEF(Comprovante)
    End Function

    Public Async Function Enviar_NFCe() As Task(Of Boolean) Implements S9_Classes.ITEF_Envio_Nota.Enviar_NFCe
        ' Each interface member delegates to the shared helper with a fixed model, 65 for NFC-e
        ' here.
        Return Await Enviar_NFe_CFe_Async(S9_Classe_Dados.Nota_Fiscal.Modelo_NF_Enum.NF_MODELO_65)
    End Function

    Public Async Function Enviar_SAT() As Task(Of Boolean) Implements S9_Classes.ITEF_Envio_Nota.Enviar_SAT
        ' Uses model 59 for SAT.
        Return Await Enviar_NFe_CFe_Async(S9_Classe_Dados.Nota_Fiscal.Modelo_NF_Enum.CFE_MODELO_59)
    End Function

    Public Async Function Imprimir_Comprovante(Comprovante As String) As Task Implements S9_Classes.ITEF_Envio_Nota.Imprimir_Comprovante
        ' Awaits receipt printing, so the interface caller resumes only when printing has
        ' finished.
        Await Mostrar_Comprovante_Async(Comprovante)
    End Function

#End Region
End Class
