Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The CF-e-SAT of a sale: the checks a sale must pass to be issued in the SAT (Valida_Movimento_SAT), the sending of
''' the sale to the device and the cancellation of its CF-e (Dispositivo_SAT). SAT_Ocorreu_Diferenca is raised when the
''' total the device issued differs from the sale's.
''' </summary>
Public Class Classe_Movimento_SAT

    Public Event SAT_Ocorreu_Diferenca()

    Private _Mensagem As String = ""

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        Me.Controlador_Movimento = Controlador_Movimento
    End Sub

    Public Property Controlador_Movimento As Classe_Movimento

    ''' <summary>What is being done now, for the screen.</summary>
    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            _Mensagem = value
        End Set
    End Property

    ''' <summary>The last answer of the device.</summary>
    Public Property Retorno_SAT As New Retorno

    ''' <summary>The errors found in the device's last answer (its code and message when it was an error), for the screen's list.</summary>
    Public ReadOnly Property Erros As List(Of String)
        Get
            If Not Retorno_SAT.houveErro Then Return New List(Of String)
            Return New List(Of String) From {Retorno_SAT.Codigo & " - " & Retorno_SAT.Mensagem}
        End Get
    End Property

    ''' <summary>An answer of the SAT device: its code and message, and whether it was an error.</summary>
    Public Class Retorno
        Public Property Codigo As String = ""
        Public Property Mensagem As String = ""
        Public Property houveErro As Boolean
        Public Property Valor_CFe As Decimal
    End Class

    ''' <summary>
    ''' A sale goes to the SAT only when written, with a total above zero, and with the consumer's CPF or CNPJ valid when
    ''' one was given (Campo_Incorreto "Valor Total" / "CPF/CNPJ do Consumidor"). Enviando: the sale is about to be sent
    ''' (its CF-e must not exist yet).
    ''' </summary>
    Public Shared Sub Valida_Movimento_SAT(Controlador_Movimento As Classe_Movimento, Enviando As Boolean)
        Dim Linha = Controlador_Movimento.Linha
        If Linha Is Nothing Then Throw New InvalidOperationException("Não há venda para o SAT.")
        Valida_Movimento_SAT(Linha)
        If Enviando AndAlso Linha.Ordem <> 0 Then
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Linha.Ordem)
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("59") Then Throw New InvalidOperationException("O CF-e desta venda já foi emitido.")
        End If
    End Sub

    ''' <summary>The checks of the sale's row.</summary>
    Public Shared Sub Valida_Movimento_SAT(Linha As Movimento)
        If Linha.Preco_Final_Somado <= 0 Then Throw New Campo_Incorreto("Valor Total", "O valor total da venda deve ser maior que zero para emitir o CF-e.")
        Dim Documento As String = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Linha.NFCE_Cupom_Documento_Cliente)
        If Documento <> "" AndAlso Not Documento_Valido(Documento) Then
            Throw New Campo_Incorreto("CPF/CNPJ do Consumidor", "O CPF/CNPJ do consumidor é inválido.")
        End If
    End Sub

    ''' <summary>Whether the digits are a CPF (11) or a CNPJ (14) with valid check digits.</summary>
    Public Shared Function Documento_Valido(Digitos As String) As Boolean
        If Digitos.Length <> 11 AndAlso Digitos.Length <> 14 Then Return False
        If Digitos.Distinct().Count() = 1 Then Return False
        Dim Numeros = Digitos.Select(Function(C) CInt(Char.GetNumericValue(C))).ToArray()
        Dim Digito = Function(Quantos As Integer) As Integer
                         Dim Soma As Integer = 0
                         For I = 0 To Quantos - 1
                             Dim Peso As Integer = If(Digitos.Length = 11, Quantos + 1 - I, If(I < Quantos - 8, Quantos - 7 - I, Quantos + 1 - I))
                             Soma += Numeros(I) * Peso
                         Next
                         Dim Resto As Integer = Soma Mod 11
                         Return If(Resto < 2, 0, 11 - Resto)
                     End Function
        Dim N As Integer = Digitos.Length
        Return Digito(N - 2) = Numeros(N - 2) AndAlso Digito(N - 1) = Numeros(N - 1)
    End Function

    ''' <summary>Cancels the sale's CF-e in the device.</summary>
    Public Sub Cancelar()
        Mensagem = "Cancelando o CF-e"
        Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
        Dim CFe = Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("59")
        If CFe Is Nothing Then Throw New InvalidOperationException("Esta venda não tem CF-e emitido.")
        Dim Resposta = SAT_Retorno_Associar_Assinatura.Ler(New Dispositivo_SAT().Cancelar_Ultima_Venda(CFe.Chave_Acesso, ""))
        ' 07000: CF-e cancelled.
        Retorno_SAT = New Retorno With {.Codigo = Resposta.Codigo, .Mensagem = Resposta.Mensagem, .houveErro = Resposta.Codigo <> "07000"}
        Mensagem = Resposta.Mensagem
        If Retorno_SAT.houveErro Then Throw New InvalidOperationException("O SAT não cancelou o CF-e: " & Resposta.Codigo & " - " & Resposta.Mensagem)
    End Sub

    ''' <summary>
    ''' Shows the extract of the sale's CF-e (issuer, number, access key, items and total, read from the XML the SAT
    ''' authorised) in a window to print. Campo_Obrigatorio_Branco when the CF-e has no authorised XML.
    ''' </summary>
    Public Sub Abrir_DANFe()
        Dim Documentos = Controlador_Movimento.Controlador_Documentos_Fiscais
        If Not Documentos.Acha1("59", Controlador_Movimento.Linha.Ordem) OrElse String.IsNullOrEmpty(Documentos.Linha.XML_Autorizacao) Then
            Throw New Campo_Obrigatorio_Branco("XML do CF-e")
        End If
        Dim XML = System.Xml.Linq.XDocument.Parse(Documentos.Linha.XML_Autorizacao)
        Dim Valor = Function(Nome As String) If(XML.Descendants().FirstOrDefault(Function(E) E.Name.LocalName = Nome)?.Value, "")
        Dim Texto As New Text.StringBuilder
        Texto.AppendLine(Valor("xNome")).AppendLine("CNPJ " & Valor("CNPJ") & "   IE " & Valor("IE"))
        Texto.AppendLine("Extrato nº " & Valor("nCFe") & " do CF-e-SAT").AppendLine("Chave: " & Documentos.Linha.Chave_Acesso).AppendLine()
        For Each Produto In XML.Descendants().Where(Function(E) E.Name.LocalName = "prod")
            Dim Campo = Function(Nome As String) If(Produto.Elements().FirstOrDefault(Function(E) E.Name.LocalName = Nome)?.Value, "")
            Texto.AppendLine(Campo("cProd") & "  " & Campo("xProd") & "  " & Campo("qCom") & " x " & Campo("vUnCom") & " = " & Campo("vProd"))
        Next
        Texto.AppendLine().AppendLine("Total R$ " & Valor("vCFe"))
        Dim Documento As New Windows.Documents.FlowDocument(New Windows.Documents.Paragraph(New Windows.Documents.Run(Texto.ToString()))) With {
            .FontFamily = New Windows.Media.FontFamily("Courier New"), .FontSize = 11, .PagePadding = New Windows.Thickness(30)}
        Dim Janela As New Windows.Window With {.Title = "Extrato do CF-e-SAT", .Width = 500, .Height = 700, .WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen,
                                               .Content = New Windows.Controls.FlowDocumentReader With {.Document = Documento}}
        Janela.Show()
    End Sub

End Class
