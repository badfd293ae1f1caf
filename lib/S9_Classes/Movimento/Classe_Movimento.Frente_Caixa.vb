Imports System.Threading.Tasks
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento

''' <summary>
''' The steps of the checkout's save and card payment (TEF) that the sale screens ask the movement for: whether the
''' sale may go on to the card payment, the issue of its NFC-e or CF-e SAT and the print of the card receipt, the
''' loyalty points and store-credit instalments of the sale, the stock check, the log versions and the effecting of
''' what the save left pending.
''' </summary>
Partial Public Class Classe_Movimento

#Region "Cartão (TEF)"
    ''' <summary>
    ''' NAO_PERMITIDO when the sale cannot go on to the card payment and its fiscal document: it is not written yet or
    ''' has no items.
    ''' </summary>
    Public Function TEF_Permite_Venda() As Retorno_Permite_Venda
        If Linha Is Nothing OrElse Linha_Nova OrElse Linha.Ordem = 0 Then Return Retorno_Permite_Venda.NAO_PERMITIDO
        If Not Controlador_Itens.Lista_Sem_Excluidos.Any() Then Return Retorno_Permite_Venda.NAO_PERMITIDO
        Return Retorno_Permite_Venda.PERMITIDO
    End Function

    ''' <summary>Whether the card receipt printed after the note carries the sale's number and total above it.</summary>
    Public Property TEF_Descrever_Comprovante As Boolean

    ''' <summary>Whether the sale screen was maximized when the card payment sent the note (the receipt then opens maximized).</summary>
    Public Property TEF_Tela_Maximizada As Boolean

    ''' <summary>
    ''' Issues the sale's NFC-e during the card payment (Controlador_Movimento_NFe.Enviar_NFe_Movimento), trying up to
    ''' Tentativas times with Intervalo_Segundos between them, and returns the SEFAZ's answer: cStat 100 with the
    ''' protocol when authorised, else the reasons. Ordem_Movimento (when not 0) is the sale to read first.
    ''' </summary>
    Public Async Function TEF_Enviar_NFCe(Descrever_Comprovante As Boolean, Optional Tentativas As Integer = 1, Optional Intervalo_Segundos As Integer = 0,
                                          Optional Mensagem As String = "", Optional Ordem_Movimento As Integer = 0,
                                          Optional Tela_Maximizada As Boolean = False) As Task(Of Classe_Movimento_NFe.Retorno_Consulta_Situacao)
        Preparar_TEF(Descrever_Comprovante, Ordem_Movimento, Tela_Maximizada)
        Dim Nfe = Controlador_Movimento_NFe
        If Not String.IsNullOrEmpty(Mensagem) Then Nfe.Mensagem = Mensagem
        For Tentativa = 1 To Math.Max(1, Tentativas)
            If Tentativa > 1 AndAlso Intervalo_Segundos > 0 Then Await Task.Delay(Intervalo_Segundos * 1000)
            If Await Nfe.Enviar_NFe_Movimento(Identificacao_Documento.NFCe) Then
                Return New Classe_Movimento_NFe.Retorno_Consulta_Situacao With {.cStat = 100, .xMotivo = "Autorizado o uso da NFC-e", .nProt = If(Nfe.Linha?.Protocolo_Autorizacao, "")}
            End If
        Next
        Return New Classe_Movimento_NFe.Retorno_Consulta_Situacao With {.xMotivo = String.Join(Environment.NewLine, Nfe.Lista_Erros)}
    End Function

    ''' <summary>
    ''' Issues the sale's CF-e in the SAT device during the card payment (Classe_Movimento_SAT.Enviar, with the checks of a
    ''' sale sent to the SAT), and returns the device's answer as a query answer: cStat 100 when
    ''' issued, else the reason. The arguments are those of TEF_Enviar_NFCe.
    ''' </summary>
    Public Async Function TEF_Enviar_SAT(Descrever_Comprovante As Boolean, Optional Tentativas As Integer = 1, Optional Intervalo_Segundos As Integer = 0,
                                         Optional Mensagem As String = "", Optional Ordem_Movimento As Integer = 0,
                                         Optional Tela_Maximizada As Boolean = False) As Task(Of Classe_Movimento_NFe.Retorno_Consulta_Situacao)
        Preparar_TEF(Descrever_Comprovante, Ordem_Movimento, Tela_Maximizada)
        Dim Sat = Controlador_Movimento_SAT
        If Not String.IsNullOrEmpty(Mensagem) Then Sat.Mensagem = Mensagem
        Dim Motivo As String = ""
        For Tentativa = 1 To Math.Max(1, Tentativas)
            If Tentativa > 1 AndAlso Intervalo_Segundos > 0 Then Await Task.Delay(Intervalo_Segundos * 1000)
            Try
                Await Sat.Enviar()
                Return New Classe_Movimento_NFe.Retorno_Consulta_Situacao With {.cStat = 100, .xMotivo = Sat.Retorno_SAT.Mensagem}
            Catch ex As Exception
                Motivo = ex.Message
            End Try
        Next
        Return New Classe_Movimento_NFe.Retorno_Consulta_Situacao With {.xMotivo = Motivo}
    End Function

    Private Sub Preparar_TEF(Descrever_Comprovante As Boolean, Ordem_Movimento As Integer, Tela_Maximizada As Boolean)
        TEF_Descrever_Comprovante = Descrever_Comprovante
        TEF_Tela_Maximizada = Tela_Maximizada
        If Ordem_Movimento <> 0 AndAlso (Linha Is Nothing OrElse Linha.Ordem <> Ordem_Movimento) Then Selecionar(Ordem_Movimento)
    End Sub

    ''' <summary>The text of the card receipt as printed: with TEF_Descrever_Comprovante, the sale's number and total above it.</summary>
    Public Function Texto_Comprovante(Comprovante As String) As String
        If Not TEF_Descrever_Comprovante OrElse Linha Is Nothing Then Return If(Comprovante, "")
        Return "Venda Seq.: " & Linha.Sequencia & " Total: " & Linha.Preco_Final_Somado.ToString("N2") & Environment.NewLine & If(Comprovante, "")
    End Function

    ''' <summary>Prints the card receipt (TEF) the card network returned on the receipt printer (Relatorio_TEF).</summary>
    Public Async Function Imprimir_Comprovante(Comprovante As String) As Task
        Relatorio.Abrir1(New Relatorio_TEF(Texto_Comprovante(Comprovante)), True, False, Classe_Configuracao_Impressoras.Impressoes.TEF, Nothing, Nothing, "Comprovante TEF", False)
        Await Task.Yield()
    End Function

    Private _Pagamento_TEF As Task(Of String)

    ''' <summary>Why the last card payment (TEF) did not end.</summary>
    Public Property Mensagem_TEF As String = ""

    ''' <summary>The value of the sale received by card (the card slips of its receipt).</summary>
    Public ReadOnly Property Valor_Cartoes_TEF As Decimal
        Get
            If _Controlador_Formas_Recebimento_Pagamento Is Nothing Then Return 0D
            Dim Cartoes = _Controlador_Formas_Recebimento_Pagamento.Controlador_Cartoes.Lista_Formas_Contas
            Return If(Cartoes Is Nothing, 0D, Cartoes.Sum(Function(C) C.Valor))
        End Get
    End Property

    ''' <summary>
    ''' Starts the card payment (TEF) of the value the sale receives by card, when the installation uses TEF
    ''' (Gerenciador_TEF); True when it started.
    ''' </summary>
    Public Function Iniciar_Pagamento_TEF() As Task(Of Boolean)
        _Pagamento_TEF = Nothing
        Mensagem_TEF = ""
        Dim Valor = Valor_Cartoes_TEF
        If Linha Is Nothing OrElse Valor <= 0 OrElse Not Gerenciador_TEF.Utiliza_TEF() Then Return Task.FromResult(False)
        Dim Identificacao = Linha.Ordem.ToString()
        _Pagamento_TEF = Task.Run(Function() New Gerenciador_TEF().Pagar(Valor, Identificacao))
        Return Task.FromResult(True)
    End Function

    ''' <summary>
    ''' Waits for the card payment started (True at once when none was): once approved, the sale's screen
    ''' (TEF_Envio_Nota) checks the stock, issues the note of the sale's model (65 NFC-e, 59 CF-e SAT) and prints the
    ''' card receipt. False, with Mensagem_TEF, when the payment or the note failed.
    ''' </summary>
    Public Async Function Aguardar_Pagamento_TEF() As Task(Of Boolean)
        Dim Pagamento = _Pagamento_TEF
        _Pagamento_TEF = Nothing
        If Pagamento Is Nothing Then Return True
        Try
            Dim Comprovante = Await Pagamento
            If TEF_Envio_Nota Is Nothing Then
                Await Imprimir_Comprovante(Comprovante)
                Return True
            End If
            TEF_Envio_Nota.Verifica_Estoque_Movimento()
            Dim Modelo = If(Linha.Modelo_Nota, "").Trim()
            If Modelo = "65" AndAlso Not Await TEF_Envio_Nota.Enviar_NFCe() Then Throw New InvalidOperationException("A NFC-e da venda não foi emitida.")
            If Modelo = "59" AndAlso Not Await TEF_Envio_Nota.Enviar_SAT() Then Throw New InvalidOperationException("O CF-e SAT da venda não foi emitido.")
            Await TEF_Envio_Nota.Imprimir_Comprovante(Comprovante)
            Return True
        Catch ex As Exception
            Mensagem_TEF = ex.Message
            Return False
        End Try
    End Function
#End Region

#Region "Gravação"
    Private _Controlador_Fidelidade_Fiscal As Classe_Movimento_Fidelidade_Fiscal
    Private _Crediario As Classe_Movimento_Crediario
    Private _Controlador_Entrada_Saida As Classe_Movimento_Entrada_Saida
    Private _Controlador_Log As Classe_Movimento_Log
    Private _Controlador_Nota_Fiscal As Classe_Movimento_Nota_Fiscal

    ''' <summary>The consumer note of the sale and its ticket.</summary>
    Public ReadOnly Property Controlador_Nota_Fiscal As Classe_Movimento_Nota_Fiscal
        Get
            If _Controlador_Nota_Fiscal Is Nothing Then _Controlador_Nota_Fiscal = New Classe_Movimento_Nota_Fiscal(Me)
            Return _Controlador_Nota_Fiscal
        End Get
    End Property

    ''' <summary>The loyalty points used and earned in the sale.</summary>
    Public ReadOnly Property Controlador_Fidelidade_Fiscal As Classe_Movimento_Fidelidade_Fiscal
        Get
            If _Controlador_Fidelidade_Fiscal Is Nothing Then _Controlador_Fidelidade_Fiscal = New Classe_Movimento_Fidelidade_Fiscal
            Return _Controlador_Fidelidade_Fiscal
        End Get
    End Property

    ''' <summary>The store-credit instalments of the movement.</summary>
    Public ReadOnly Property Crediario As Classe_Movimento_Crediario
        Get
            If _Crediario Is Nothing Then _Crediario = New Classe_Movimento_Crediario(Me)
            Return _Crediario
        End Get
    End Property

    ''' <summary>The stock side of the movement (the check of quantities changed with the stock effected).</summary>
    Public ReadOnly Property Controlador_Entrada_Saida As Classe_Movimento_Entrada_Saida
        Get
            If _Controlador_Entrada_Saida Is Nothing Then _Controlador_Entrada_Saida = New Classe_Movimento_Entrada_Saida(Me)
            Return _Controlador_Entrada_Saida
        End Get
    End Property

    ''' <summary>The log versions of the movement.</summary>
    Public ReadOnly Property Controlador_Log As Classe_Movimento_Log
        Get
            If _Controlador_Log Is Nothing Then _Controlador_Log = New Classe_Movimento_Log(Me)
            Return _Controlador_Log
        End Get
    End Property

    ''' <summary>Whether the financial settlement tied to the movement (its forms of receipt) changed since it was read or written.</summary>
    Public Function Houve_Alteracao_Contrato_Financeiro_Vinculado() As Boolean
        Return _Controlador_Formas_Recebimento_Pagamento IsNot Nothing AndAlso _Controlador_Formas_Recebimento_Pagamento.Ocorreu_Alteracao
    End Function

    ''' <summary>
    ''' Whether a save that is no receipt effects the movement's finance: Linha.Total_Recebido takes what its settlement
    ''' received (Controlador_Formas_Recebimento_Pagamento, holding the movement's accounts as the receipt panel prepares
    ''' them), and the finance is effected only when the operation effects it on saving and what was received covers the
    ''' total, as the receipt checks it (Validar_Dados); otherwise the movement is left for its receipt.
    ''' </summary>
    Public Function Recebido_Efetiva_Financeiro() As Boolean
        Dim Formas = Controlador_Formas_Recebimento_Pagamento
        Linha.Total_Recebido = Formas.Valor_Pago_Recebido_Calculado
        If Controlador_Operacoes.Linha Is Nothing OrElse
           Controlador_Operacoes.Linha.Momento_Efetiva_Financeiro <> CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Momento_Efetiva_Financeiro.Sim)) Then Return False
        Return Formas.Lista_Informacoes_Contas.Count > 0 AndAlso Formas.Valor_Faltante = 0
    End Function

    ''' <summary>
    ''' Effects what the save left pending and writes the movement: the stock when it is being effected
    ''' (Efetivando_Estoque; Efetiva_Estoque), the financial settlement when it is being effected or changed (its
    ''' forms of receipt written, the movement marked Efetivado_Financeiro). A failure is thrown.
    ''' </summary>
    Public Async Function Efetiva_GravaAsync() As Task
        If Linha Is Nothing Then Exit Function
        If Linha.Efetivando_Estoque <> 0 AndAlso Not Linha.Efetivado_Estoque.GetValueOrDefault() Then
            If Not Await Efetiva_Estoque(Desefetiva:=False, Necessita_Efetivacao:=True) Then Throw New InvalidOperationException("Falha ao tentar efetivar o estoque.")
        End If
        If Linha.Efetivando_Financeiro OrElse Houve_Alteracao_Contrato_Financeiro_Vinculado() Then
            Dim Formas = Controlador_Formas_Recebimento_Pagamento
            If Formas.Linha IsNot Nothing Then
                Formas.Linha.Ordem_Movimento = Linha.Ordem
                Formas.Gravar_Linha(Linha.Efetivando_Financeiro OrElse Linha.Efetivado_Financeiro)
                Linha.Ordem_Financeiro = Formas.Ordem_Financeiro
                Formas.Ocorreu_Alteracao = False
            End If
            If Linha.Efetivando_Financeiro Then Linha.Efetivado_Financeiro = True
            If Linha.Efetivando_Financeiro Then Gravar_Pagamento_Frete()
        End If
        Linha.Efetivando_Estoque = 0
        Linha.Efetivando_Financeiro = False
        Gravar()
    End Function

    ''' <summary>Writes, as the movement's finance is effected, the payment of its freight paid apart (the entry's); other movements have none.</summary>
    Protected Overridable Sub Gravar_Pagamento_Frete()
    End Sub
#End Region

End Class
