Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The CF-e-SAT of a sale: the checks a sale must pass to be issued in the SAT (Valida_Movimento_SAT), the sending of
''' the sale's CF-e (Montar_XML_CFe) to the device and the cancellation of its CF-e (Montar_XML_CFe_Cancelamento), each
''' through the device (Dispositivo_SAT). SAT_Ocorreu_Diferenca is raised when the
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

    ''' <summary>
    ''' Sends the sale to the SAT (Valida_Movimento_SAT first): its CF-e is built from the sale (Montar_XML_CFe) and sent
    ''' through the branch's device; issued (code 06000) the CF-e is written as the sale's fiscal document (model 59) and
    ''' SAT_Ocorreu_Diferenca is raised when its total differs from the sale's. Any other answer, or the device's failure,
    ''' is kept in Retorno_SAT and thrown. The sale is read on the caller's thread; only the device is waited for apart.
    ''' </summary>
    Public Async Function Enviar() As Threading.Tasks.Task
        Retorno_SAT = New Retorno
        Try
            Valida_Movimento_SAT(Controlador_Movimento, True)
            Mensagem = "Enviando o CF-e"
            Dim Dispositivo As New Dispositivo_SAT
            If Dispositivo.Controlador_Parametros_SAT Is Nothing Then Throw New InvalidOperationException("O SAT não foi configurado nesta filial.")
            Dim Venda = Controlador_Movimento.Linha
            Dim Itens = Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados).ToList()
            Dim Filial = Ambiente.Filial_Atual.Instancia
            Dim Dados As Dictionary(Of View_Movimento_Prod_Serv, Classe_Movimento_NFe.Dados_Fiscais_Item)
            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dados = Classe_Movimento_NFe.Dados_Fiscais_Itens(Contexto, Itens, False, Controlador_Movimento.Controlador_Operacoes.Linha.Ordem, CStr(Filial.UF))
            End Using
            Dim Cartoes As Decimal = Math.Min(Controlador_Movimento.Valor_Cartoes_TEF, Venda.Preco_Final_Somado)
            Dim Pagamentos As New List(Of KeyValuePair(Of String, Decimal))
            If Cartoes > 0 Then Pagamentos.Add(New KeyValuePair(Of String, Decimal)("03", Cartoes))
            If Venda.Preco_Final_Somado > Cartoes Then Pagamentos.Add(New KeyValuePair(Of String, Decimal)("01", Venda.Preco_Final_Somado - Cartoes))
            Dim XML = Montar_XML_CFe(Venda, Itens, Function(I) If(Dados.ContainsKey(I), Dados(I), Nothing), Ambiente.SAT.CNPJ_Desenvolvedor, CStr(Filial.SAT_Assinatura),
                                     Ambiente.Caixa_Atual.Codigo, CStr(Filial.CNPJ), CStr(Filial.IE), Pagamentos)
            Dim Codigo_Ativacao As String = Dispositivo.Controlador_Parametros_SAT.Codigo_Ativacao
            Dim Resposta = If(Await Threading.Tasks.Task.Run(Function() Dispositivo.Enviar_Dados_Venda(Codigo_Ativacao, XML)), "")
            Dim Valor = Campo_Resposta(Resposta)
            ' 06000: CF-e issued.
            Retorno_SAT = New Retorno With {.Codigo = Valor(1), .Mensagem = Valor(3), .houveErro = Valor(1) <> "06000",
                                            .Valor_CFe = Decimal.Parse(If(Valor(9) = "", "0", Valor(9)), Globalization.CultureInfo.InvariantCulture)}
            If Retorno_SAT.houveErro Then Throw New InvalidOperationException("O SAT não emitiu o CF-e: " & Valor(1) & " - " & Valor(3))
            Dim CFe = Arquivo_CFe(Resposta)
            Dim Documento_CFe = System.Xml.Linq.XDocument.Parse(CFe)
            Dim No = Function(Nome As String) If(Documento_CFe.Descendants().FirstOrDefault(Function(E) E.Name.LocalName = Nome)?.Value, "")
            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Contexto.Set(Of Movimento_Documentos_Fiscais)().Add(New Movimento_Documentos_Fiscais With {
                    .Ordem_Movimento = Venda.Ordem, .Modelo = "59", .Numero = No("nCFe"), .Serie = No("nserieSAT"),
                    .Chave_Acesso = Valor(8).Replace("CFe", ""), .XML_Autorizacao = CFe, .Data_Emissao = Date.Now})
                Contexto.SaveChanges()
            End Using
            Mensagem = Valor(3)
            If Retorno_SAT.Valor_CFe <> Venda.Preco_Final_Somado Then RaiseEvent SAT_Ocorreu_Diferenca()
        Catch ex As Exception
            If Not Retorno_SAT.houveErro Then Retorno_SAT = New Retorno With {.Mensagem = ex.Message, .houveErro = True}
            Mensagem = ex.Message
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The CF-e of a sale as the SAT takes it (input data, layout 0.08): the software house and its signature, the
    ''' register, the issuer, the consumer's CPF or CNPJ when given, one det per item (code, name, NCM, CFOP, unit,
    ''' quantity, unit price, discount with its share of the sale's, Descontos_Itens; ICMS of its CST/CSOSN with the item's rate, PIS and COFINS of their CST at the
    ''' tax class's rates, each the item's else its class's) and the payments (form code and value).
    ''' </summary>
    Public Shared Function Montar_XML_CFe(Venda As Movimento, Itens As IEnumerable(Of View_Movimento_Prod_Serv),
                                          Dados_Itens As Func(Of View_Movimento_Prod_Serv, Classe_Movimento_NFe.Dados_Fiscais_Item),
                                          CNPJ_Software_House As String, Assinatura_AC As String, Numero_Caixa As String, CNPJ_Emitente As String, IE_Emitente As String,
                                          Pagamentos As IEnumerable(Of KeyValuePair(Of String, Decimal))) As String
        Dim Cultura = Globalization.CultureInfo.InvariantCulture
        Dim Digitos = Function(Texto As String) JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(Texto, ""))
        Dim Texto2 = Function(V As Decimal) Math.Round(V, 2, MidpointRounding.AwayFromZero).ToString("0.00", Cultura)
        Dim Texto4 = Function(V As Decimal) V.ToString("0.00##", Cultura)
        Dim Info As New XElement("infCFe", New XAttribute("versaoDadosEnt", "0.08"), Ide_CFe(CNPJ_Software_House, Assinatura_AC, Numero_Caixa),
            New XElement("emit", New XElement("CNPJ", Digitos(CNPJ_Emitente)), New XElement("IE", Digitos(IE_Emitente)), New XElement("indRatISSQN", "N")),
            Destinatario_CFe(Venda.NFCE_Cupom_Documento_Cliente))
        Dim Numero_Item As Integer = 0
        Dim Descontos = Classe_Movimento_Descontos_Sobre_Itens.Descontos_Itens(Venda, Itens.ToList())
        For Each Item In Itens
            Numero_Item += 1
            Dim Dados = If(Dados_Itens Is Nothing, Nothing, Dados_Itens(Item))
            If Dados Is Nothing Then Dados = New Classe_Movimento_NFe.Dados_Fiscais_Item
            Dim Classe = Dados.Classe_Imposto
            Dim Produto As New XElement("prod", New XElement("cProd", Item.Codigo), New XElement("xProd", Item.Nome))
            If Dados.NCM <> "" Then Produto.Add(New XElement("NCM", Dados.NCM))
            Produto.Add(New XElement("CFOP", If(String.IsNullOrEmpty(Item.Codigo_CFOP_Prod_NF), Item.CFOP_NF, Item.Codigo_CFOP_Prod_NF)),
                        New XElement("uCom", If(Dados.Unidade = "", "UN", Dados.Unidade)), New XElement("qCom", Item.Quantidade.ToString("0.0000", Cultura)),
                        New XElement("vUnCom", Item.Preco_Unitario.ToString("0.00##", Cultura)), New XElement("indRegra", "A"))
            If Descontos(Item) > 0 Then Produto.Add(New XElement("vDesc", Texto2(Descontos(Item))))
            Dim Valor_Item As Decimal = Math.Round(Item.Quantidade * Item.Preco_Unitario, 2, MidpointRounding.AwayFromZero) - Descontos(Item)

            Dim CST As String = If(String.IsNullOrWhiteSpace(Item.ICMS_CST_CSOSN), If(Classe Is Nothing, "", If(Classe.ICMS_CST_CSOSN, "")), Item.ICMS_CST_CSOSN).Trim()
            If CST = "" Then Throw New InvalidOperationException("O item " & Item.Codigo & " não tem CST/CSOSN de ICMS.")
            Dim ICMS As XElement
            If CST.Length = 3 Then
                ICMS = New XElement(If(CST = "900", "ICMSSN900", "ICMSSN102"), New XElement("Orig", Item.Origem_Mercadoria), New XElement("CSOSN", CST))
                If CST = "900" Then ICMS.Add(New XElement("pICMS", Texto4(Item.ICMS_Normal_Percentual)))
            ElseIf {"00", "20", "90"}.Contains(CST) Then
                ' The SAT takes the item's whole value as the base: a reduced base (CST 20) goes as the rate it leaves.
                Dim Percentual = If(CST = "20" AndAlso Classe IsNot Nothing, Item.ICMS_Normal_Percentual * (1D - Classe.ICMS_Norm_Percentual_Base_Reduzida / 100D), Item.ICMS_Normal_Percentual)
                ICMS = New XElement("ICMS00", New XElement("Orig", Item.Origem_Mercadoria), New XElement("CST", CST), New XElement("pICMS", Texto4(Percentual)))
            Else
                ICMS = New XElement("ICMS40", New XElement("Orig", Item.Origem_Mercadoria), New XElement("CST", CST))
            End If
            Dim Imposto As New XElement("imposto", New XElement("ICMS", ICMS))
            Dim CST_PIS_COFINS As String = If(String.IsNullOrWhiteSpace(Item.PIS_COFINS_CST), If(Classe Is Nothing, "", If(Classe.PIS_COFINS_CST, "")), Item.PIS_COFINS_CST).Trim()
            If CST_PIS_COFINS = "" Then Throw New InvalidOperationException("O item " & Item.Codigo & " não tem CST de PIS/COFINS.")
            For Each Tributo In {"PIS", "COFINS"}
                Dim Percentual As Decimal = If(Classe Is Nothing, 0D, If(Tributo = "PIS", Classe.PIS_Percentual_Norm, Classe.COFINS_Percentual_Norm))
                Dim Grupo As XElement
                If {"04", "05", "06", "07", "08", "09"}.Contains(CST_PIS_COFINS) Then
                    Grupo = New XElement(Tributo & "NT", New XElement("CST", CST_PIS_COFINS))
                ElseIf CST_PIS_COFINS = "49" Then
                    Grupo = New XElement(Tributo & "SN", New XElement("CST", CST_PIS_COFINS))
                Else
                    Grupo = New XElement(Tributo & If({"01", "02"}.Contains(CST_PIS_COFINS), "Aliq", "Outr"), New XElement("CST", CST_PIS_COFINS),
                                         New XElement("vBC", Texto2(Valor_Item)), New XElement("p" & Tributo, (Percentual / 100D).ToString("0.0000", Cultura)))
                End If
                Imposto.Add(New XElement(Tributo, Grupo))
            Next
            Info.Add(New XElement("det", New XAttribute("nItem", Numero_Item), Produto, Imposto))
        Next
        If Numero_Item = 0 Then Throw New InvalidOperationException("A venda não tem itens.")
        Info.Add(New XElement("total"), New XElement("pgto", Pagamentos.Select(Function(P) New XElement("MP", New XElement("cMP", P.Key), New XElement("vMP", Texto2(P.Value))))))
        Return New XElement("CFe", Info).ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>The ide of a CF-e or of its cancellation: the software house's CNPJ and signature and the register's number.</summary>
    Private Shared Function Ide_CFe(CNPJ_Software_House As String, Assinatura_AC As String, Numero_Caixa As String) As XElement
        Return New XElement("ide", New XElement("CNPJ", JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(CNPJ_Software_House, ""))),
                            New XElement("signAC", If(Assinatura_AC, "")), New XElement("numeroCaixa", CInt(Val(Numero_Caixa)).ToString("000")))
    End Function

    ''' <summary>The dest of a CF-e or of its cancellation: the consumer's CPF or CNPJ, when given.</summary>
    Private Shared Function Destinatario_CFe(Documento_Consumidor As String) As XElement
        Dim Documento = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(Documento_Consumidor, ""))
        Return New XElement("dest", If(Documento = "", Nothing, New XElement(If(Documento.Length = 14, "CNPJ", "CPF"), Documento)))
    End Function

    ''' <summary>
    ''' The cancellation of a sale's CF-e as the SAT takes it (CFeCanc, layout 0.08): the CF-e's key ("CFe" and its 44
    ''' digits), the software house and its signature, the register and the sale's consumer (the same CPF or CNPJ).
    ''' </summary>
    Public Shared Function Montar_XML_CFe_Cancelamento(Chave_CFe As String, CNPJ_Software_House As String, Assinatura_AC As String,
                                                       Numero_Caixa As String, Documento_Consumidor As String) As String
        Return New XElement("CFeCanc", New XElement("infCFe", New XAttribute("chCanc", "CFe" & Chave_CFe),
            Ide_CFe(CNPJ_Software_House, Assinatura_AC, Numero_Caixa), New XElement("emit"), Destinatario_CFe(Documento_Consumidor),
            New XElement("total"), New XElement("infAdic"))).ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>The device's answer "session|code|...|message|..." read field by field ("" past its end).</summary>
    Private Shared Function Campo_Resposta(Resposta As String) As Func(Of Integer, String)
        Dim Parte = If(Resposta, "").Split("|"c)
        Return Function(I As Integer) If(Parte.Length > I, Parte(I), "")
    End Function

    ''' <summary>The CF-e (or its cancellation) the device returned, in Base64 in its answer's seventh field.</summary>
    Private Shared Function Arquivo_CFe(Resposta As String) As String
        Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(Campo_Resposta(Resposta)(6)))
    End Function

    ''' <summary>
    ''' Cancels the sale's CF-e in the device with the branch's activation code and its cancellation
    ''' (Montar_XML_CFe_Cancelamento); cancelled (code 07000) the CF-e is recorded so, with the cancellation the device
    ''' returned, which its export writes. Any other answer is kept in Retorno_SAT and thrown.
    ''' </summary>
    Public Sub Cancelar()
        Mensagem = "Cancelando o CF-e"
        Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
        Dim CFe = Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("59")
        If CFe Is Nothing Then Throw New InvalidOperationException("Esta venda não tem CF-e emitido.")
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim XML = Montar_XML_CFe_Cancelamento(CFe.Chave_Acesso, Ambiente.SAT.CNPJ_Desenvolvedor, CStr(Filial.SAT_Assinatura), Ambiente.Caixa_Atual.Codigo,
                                              Controlador_Movimento.Linha.NFCE_Cupom_Documento_Cliente)
        Dim Dispositivo As New Dispositivo_SAT
        If Dispositivo.Controlador_Parametros_SAT Is Nothing Then Throw New InvalidOperationException("O SAT não foi configurado nesta filial.")
        Dim Resposta = Dispositivo.Cancelar_Ultima_Venda(Dispositivo.Controlador_Parametros_SAT.Codigo_Ativacao, "CFe" & CFe.Chave_Acesso, XML)
        Dim Valor = Campo_Resposta(Resposta)
        ' 07000: CF-e cancelled.
        Retorno_SAT = New Retorno With {.Codigo = Valor(1), .Mensagem = Valor(3), .houveErro = Valor(1) <> "07000"}
        Mensagem = Valor(3)
        If Retorno_SAT.houveErro Then Throw New InvalidOperationException("O SAT não cancelou o CF-e: " & Valor(1) & " - " & Valor(3))
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Documento = Contexto.Set(Of Movimento_Documentos_Fiscais)().Find(CFe.Ordem)
            Documento.Documento_Cancelado = True
            Documento.XML_Cancelamento = Arquivo_CFe(Resposta)
            Contexto.SaveChanges()
        End Using
        CFe.Documento_Cancelado = True
        CFe.XML_Cancelamento = Arquivo_CFe(Resposta)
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
        Texto.AppendLine(Valor("xNome")).AppendLine("CNPJ " & XML.Descendants("emit").Elements("CNPJ").FirstOrDefault()?.Value & "   IE " & Valor("IE"))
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
