Imports System.Globalization
Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' STAND-IN for the SAT device (CF-e-SAT equipment) and its maker's communication library, which are hardware outside
''' this program. It stands for a plain SAT attached to this computer, activated with the activation code of the
''' branch's SAT settings when first used (or, with none, the first code given): each command is answered as a SAT
''' answers it ("session|code|..."), a wrong activation code refused. The CF-e of a sale is completed from the input
''' data sent (its number in the device's sequence, access key, time stamp, issuer's name, item and CF-e totals) and
''' answered with its number, key, time stamp, total and QR code data; the last one can be cancelled. Its codes, state
''' (blocked, network), last CF-e and log are kept in the file Dispositivo_SAT.xml beside the program.
''' </summary>
Public Class Dispositivo_SAT

    Private Shared ReadOnly _Sorteio As New Random
    Private ReadOnly _Arquivo As String = IO.Path.Combine(Ambiente.Sistema.StartUpPath, "Dispositivo_SAT.xml")
    Private _Estado As XElement
    Private _Controlador_Parametros_SAT As Configuracao_SAT
    Private _Lido As Boolean

    ''' <summary>The SAT settings of the current branch, or Nothing when none was configured.</summary>
    Public ReadOnly Property Controlador_Parametros_SAT As Configuracao_SAT
        Get
            If Not _Lido Then
                _Lido = True
                Dim Filial = Ambiente.Filial_Atual.Instancia
                Dim Ordem_Filial As Integer = If(Filial Is Nothing, 0, CInt(Filial.Ordem))
                Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Controlador_Parametros_SAT = Contexto.Set(Of Configuracao_SAT)().FirstOrDefault(Function(C) C.Ordem_Filial = Ordem_Filial)
                End Using
            End If
            Return _Controlador_Parametros_SAT
        End Get
    End Property

    ''' <summary>The device's memory, read from its file the first time; a device never used is activated now.</summary>
    Private Function Estado(Optional Codigo_Dado As String = "") As XElement
        If _Estado Is Nothing Then
            _Estado = If(IO.File.Exists(_Arquivo), XElement.Load(_Arquivo), New XElement("SAT",
                New XAttribute("Numero_Serie", _Sorteio.Next(100000000, 999999999)), New XAttribute("Numero", 0), New XAttribute("Bloqueado", False),
                New XAttribute("Codigo_Ativacao", If(Controlador_Parametros_SAT?.Codigo_Ativacao, If(Codigo_Dado, "")))))
        End If
        Return _Estado
    End Function

    Private Function Codigo_Confere(Codigo_Ativacao As String) As Boolean
        Return Codigo_Ativacao = Estado(Codigo_Ativacao).@Codigo_Ativacao
    End Function

    ''' <summary>The answer to a command: a session number, the code and the fields given, joined by "|"; written in the device's log.</summary>
    Private Function Resposta(Comando As String, Codigo As String, ParamArray Campos() As String) As String
        Estado().Add(New XElement("Log", Date.Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & Comando & " " & Codigo))
        Estado().Save(_Arquivo)
        Return _Sorteio.Next(100000, 999999) & "|" & Codigo & "|" & String.Join("|", Campos)
    End Function

    ''' <summary>
    ''' Gives the CF-e (or its cancellation) its number, access key (the state of the branch, the issuer's CNPJ, model
    ''' 59, the device's serial number, the number and a random code) and time stamp; returns the key.
    ''' </summary>
    Private Function Numerar(Info As XElement, CNPJ As String, Momento As Date) As String
        Dim Numero As Integer = CInt(Estado().@Numero) + 1
        Estado().SetAttributeValue("Numero", Numero)
        Dim Codigo As String = _Sorteio.Next(0, 999999).ToString("000000")
        Dim Chave As String = Classe_Movimento_NFe.Codigo_UF(Classe_Movimento_NFe.UF_Filial()).ToString("00") & Momento.ToString("yyMM") & CNPJ.PadLeft(14, "0"c) & "59" &
                              Estado().@Numero_Serie & Numero.ToString("000000") & Codigo
        Chave &= Classe_Movimento_NFe.Digito_Verificador_Chave(Chave)
        Info.SetAttributeValue("Id", "CFe" & Chave)
        Info.Element("ide").AddFirst(New XElement("cUF", Chave.Substring(0, 2)), New XElement("cNF", Codigo), New XElement("mod", "59"),
                                     New XElement("nserieSAT", Estado().@Numero_Serie), New XElement("nCFe", Numero.ToString("000000")),
                                     New XElement("dEmi", Momento.ToString("yyyyMMdd")), New XElement("hEmi", Momento.ToString("HHmmss")), New XElement("cDV", Chave.Substring(43)))
        Return Chave
    End Function

    ''' <summary>
    ''' The CF-e completed from the sale's input data: numbered (Numerar), the issuer's name (the branch's), each item's
    ''' value (vProd, vItem: quantity x unit price less its discount) and the CF-e's total (vCFe).
    ''' </summary>
    Private Function Emitir(XML_CFe As String, Momento As Date) As XElement
        Dim CFe = XElement.Parse(XML_CFe)
        Dim Info = CFe.Element("infCFe")
        Dim Emitente = Info.Element("emit")
        Numerar(Info, Emitente.Element("CNPJ").Value, Momento)
        Emitente.Element("CNPJ").AddAfterSelf(New XElement("xNome", CStr(Ambiente.Filial_Atual.Instancia?.Nome)))
        Dim Numero = Function(E As XElement) If(E Is Nothing, 0D, Decimal.Parse(E.Value, CultureInfo.InvariantCulture))
        Dim Total As Decimal = 0
        For Each Produto In Info.Elements("det").Elements("prod")
            Dim Valor_Produto As Decimal = Math.Round(Numero(Produto.Element("qCom")) * Numero(Produto.Element("vUnCom")), 2, MidpointRounding.AwayFromZero)
            Produto.Add(New XElement("vProd", Valor_Produto.ToString("0.00", CultureInfo.InvariantCulture)),
                        New XElement("vItem", (Valor_Produto - Numero(Produto.Element("vDesc"))).ToString("0.00", CultureInfo.InvariantCulture)))
            Total += Valor_Produto - Numero(Produto.Element("vDesc"))
        Next
        Info.Element("total").Add(New XElement("vCFe", Total.ToString("0.00", CultureInfo.InvariantCulture)))
        Return CFe
    End Function

    ''' <summary>The answer carrying a CF-e: its XML in Base64, time stamp, key, total, consumer's document and the signature of its QR code.</summary>
    Private Function Resposta_CFe(Comando As String, Codigo As String, Mensagem As String, CFe As XElement, Momento As Date) As String
        Dim Info = CFe.Element("infCFe")
        Dim Campos = {Momento.ToString("yyyyMMddHHmmss"), CStr(Info.@Id), Info.Element("total").Element("vCFe").Value, If(Info.Element("dest")?.Elements().FirstOrDefault()?.Value, "")}
        Dim QR As String = Convert.ToBase64String(Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(String.Join("|", Campos))))
        Return Resposta(Comando, Codigo, {"0000", Mensagem, "", "", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(CFe.ToString(SaveOptions.DisableFormatting)))}.Concat(Campos).Concat({QR}).ToArray())
    End Function

    ''' <summary>Associates the signature of the software house (CNPJ of the developer and of the taxpayer) with the device.</summary>
    Public Function Associar_Assinatura(CNPJ_Software_House As String, Assinatura As String) As SAT_Retorno_Associar_Assinatura
        Estado().SetAttributeValue("Assinatura_AC", CNPJ_Software_House & "|" & Assinatura)
        Return SAT_Retorno_Associar_Assinatura.Ler(Resposta("AssociarAssinatura", "13000", "Assinatura do AC Registrada", "", ""))
    End Function

    ''' <summary>Sends the CF-e of a sale (XML) with the activation code; returns the device's answer.</summary>
    Public Function Enviar_Dados_Venda(Codigo_Ativacao As String, XML_CFe As String) As String
        If Not Codigo_Confere(Codigo_Ativacao) Then Return Resposta("EnviarDadosVenda", "06001", "0000", "Código de ativação inválido", "", "")
        If CBool(Estado().@Bloqueado) Then Return Resposta("EnviarDadosVenda", "06005", "0000", "SAT bloqueado pelo contribuinte", "", "")
        Dim Momento = Date.Now
        Dim CFe = Emitir(XML_CFe, Momento)
        Estado().SetElementValue("Ultimo_CFe", CFe.ToString(SaveOptions.DisableFormatting))
        Return Resposta_CFe("EnviarDadosVenda", "06000", "Emitido com sucesso + conteúdo notas.", CFe, Momento)
    End Function

    ''' <summary>
    ''' Cancels the last CF-e (its access key) with the activation code and the cancellation XML, which is numbered with
    ''' the sale's issuer and total; returns the device's answer.
    ''' </summary>
    Public Function Cancelar_Ultima_Venda(Codigo_Ativacao As String, Chave As String, XML_Cancelamento As String) As String
        If Not Codigo_Confere(Codigo_Ativacao) Then Return Resposta("CancelarUltimaVenda", "07001", "0000", "Código de ativação inválido", "", "")
        Dim Ultimo = Estado().Element("Ultimo_CFe")
        Dim Venda = If(Ultimo Is Nothing, Nothing, XElement.Parse(Ultimo.Value).Element("infCFe"))
        If Venda Is Nothing OrElse Venda.@Id <> Chave Then Return Resposta("CancelarUltimaVenda", "07002", "0000", "Cupom inválido: não é o último CF-e emitido", "", "")
        Dim Momento = Date.Now
        Dim Cancelamento = XElement.Parse(XML_Cancelamento)
        Dim Info = Cancelamento.Element("infCFe")
        Info.Element("emit").ReplaceWith(Venda.Element("emit"))
        Numerar(Info, Venda.Element("emit").Element("CNPJ").Value, Momento)
        Info.Element("total").Add(Venda.Element("total").Element("vCFe"))
        Ultimo.Remove()
        Return Resposta_CFe("CancelarUltimaVenda", "07000", "Cupom cancelado com sucesso + conteúdo CF-e-SAT cancelado.", Cancelamento, Momento)
    End Function

    ''' <summary>Asks the device its operational status (serial number, network, date and time, last CF-e, state); returns the device's answer.</summary>
    Public Function Consultar_Status_Operacional(Codigo_Ativacao As String) As String
        If Not Codigo_Confere(Codigo_Ativacao) Then Return Resposta("ConsultarStatusOperacional", "10001", "Código de ativação inválido", "", "")
        Dim Rede = Function(Nome As String) If(Estado().Element("config")?.Element(Nome)?.Value, "")
        Return Resposta("ConsultarStatusOperacional", "10000", "Resposta com Sucesso.", "", "", Estado().@Numero_Serie, Rede("tipoLan"), Rede("lanIP"), "", Rede("lanMask"),
                        Rede("lanGW"), Rede("lanDNS1"), Rede("lanDNS2"), "CONECTADO", "", "", "", Date.Now.ToString("yyyyMMddHHmmss"), "", "0.08",
                        CInt(Estado().@Numero).ToString("000000"), "", "", "", "", "", "", If(CBool(Estado().@Bloqueado), "1", "0"))
    End Function

    ''' <summary>Changes the activation code (Opcao 1) or the emergency code (Opcao 2).</summary>
    Public Function Trocar_Codigo_De_Ativacao(Codigo_Atual As String, Opcao As Integer, Novo_Codigo As String, Confirmacao As String) As String
        If Not Codigo_Confere(Codigo_Atual) Then Return Resposta("TrocarCodigoDeAtivacao", "18001", "Código de ativação inválido", "", "")
        If Novo_Codigo <> Confirmacao Then Return Resposta("TrocarCodigoDeAtivacao", "18002", "Código de ativação de confirmação inválido", "", "")
        Estado().SetAttributeValue(If(Opcao = 1, "Codigo_Ativacao", "Codigo_Emergencia"), Novo_Codigo)
        Return Resposta("TrocarCodigoDeAtivacao", "18000", "Código de ativação alterado com sucesso.", "", "")
    End Function

    ''' <summary>Asks the device for its log (the answer carries it in Base64).</summary>
    Public Function Extrair_Logs(Codigo_Ativacao As String) As String
        If Not Codigo_Confere(Codigo_Ativacao) Then Return Resposta("ExtrairLogs", "15001", "Código de ativação inválido", "", "")
        Dim Log = String.Join(vbCrLf, Estado().Elements("Log").Select(Function(L) L.Value))
        Return Resposta("ExtrairLogs", "15000", "Transferência completa", "", "", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Log)))
    End Function

    ''' <summary>Sends a test CF-e (XML) through the device to the tax authority and back; returns the device's answer.</summary>
    Public Function Teste_Fim_A_Fim(Codigo_Ativacao As String, XML_CFe As String) As String
        If Not Codigo_Confere(Codigo_Ativacao) Then Return Resposta("TesteFimAFim", "09001", "Código de ativação inválido", "", "")
        Dim Momento = Date.Now
        Dim Info = Emitir(XML_CFe, Momento).Element("infCFe")
        Return Resposta("TesteFimAFim", "09000", "Emitido com sucesso", "", "", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Info.Parent.ToString(SaveOptions.DisableFormatting))),
                        Momento.ToString("yyyyMMddHHmmss"), Info.Element("ide").Element("nCFe").Value, CStr(Info.@Id))
    End Function

    ''' <summary>Asks the device to update its basic software from the tax authority; returns the device's answer.</summary>
    Public Function Atualizar_Software_SAT(Codigo_Ativacao As String) As String
        If Not Codigo_Confere(Codigo_Ativacao) Then Return Resposta("AtualizarSoftwareSAT", "14001", "Código de ativação inválido", "", "")
        Return Resposta("AtualizarSoftwareSAT", "14000", "Software atualizado com sucesso.", "", "")
    End Function

    ''' <summary>Blocks the device (BloquearSAT) with the activation code: it issues nothing until unblocked; returns the device's answer.</summary>
    Public Function Bloquear_SAT(Codigo_Ativacao As String) As String
        If Not Codigo_Confere(Codigo_Ativacao) Then Return Resposta("BloquearSAT", "16001", "Código de ativação inválido", "", "")
        Estado().SetAttributeValue("Bloqueado", True)
        Return Resposta("BloquearSAT", "16000", "Equipamento SAT bloqueado com sucesso.", "", "")
    End Function

    ''' <summary>Unblocks the device (DesbloquearSAT) with the activation code; returns the device's answer.</summary>
    Public Function Desbloquear_SAT(Codigo_Ativacao As String) As String
        If Not Codigo_Confere(Codigo_Ativacao) Then Return Resposta("DesbloquearSAT", "17001", "Código de ativação inválido", "", "")
        Estado().SetAttributeValue("Bloqueado", False)
        Return Resposta("DesbloquearSAT", "17000", "Equipamento SAT desbloqueado com sucesso.", "", "")
    End Function

    ''' <summary>Asks whether the device is in operation (ConsultarSAT); returns the device's answer.</summary>
    Public Function Consultar_SAT() As String
        Return Resposta("ConsultarSAT", "08000", "SAT em operação", "", "")
    End Function

    ''' <summary>Sends the network settings (XML) to the device, which keeps them; returns the device's answer.</summary>
    Public Function Configurar_Interface_De_Rede(Codigo_Ativacao As String, XML_Configuracao As String) As String
        If Not Codigo_Confere(Codigo_Ativacao) Then Return Resposta("ConfigurarInterfaceDeRede", "12001", "Código de ativação inválido", "", "")
        Estado().Elements("config").Remove()
        Estado().Add(XElement.Parse(XML_Configuracao))
        Return Resposta("ConfigurarInterfaceDeRede", "12000", "Rede Configurada com Sucesso", "", "")
    End Function

End Class
