Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The events of the NF-e or NFC-e of a movement (table NFe_Eventos): Encontra_NFe reads the movement's note and its
''' last event of the type set (Tipo_Evento), or starts a new one; Cancelar_NFe and Enviar_Carta_Correcao_NFe check
''' it, build the event (envEvento) signed with the branch's certificate, send it to the SEFAZ (Servico_NFe_SEFAZ) and,
''' when the SEFAZ registers it (cStat 135 or 136), write it with its protocol and keep it with the answer
''' (procEventoNFe); a cancelled note is marked so. Any other answer is thrown with its reason.
''' </summary>
Public Class Classe_NFe_Eventos
    Inherits S9Classe_Dados(Of NFe_Eventos)

    ''' <summary>The conditions of use the layout of the correction letter requires (xCondUso).</summary>
    Public Const Condicao_Uso_Carta_Correcao As String = "A Carta de Correcao e disciplinada pelo paragrafo 1o-A do art. 7o do Convenio S/N, de 15 de dezembro de 1970 e pode ser utilizada para regularizacao de erro ocorrido na emissao de documento fiscal, desde que o erro nao esteja relacionado com: I - as variaveis que determinam o valor do imposto tais como: base de calculo, aliquota, diferenca de preco, quantidade, valor da operacao ou da prestacao; II - a correcao de dados cadastrais que implique mudanca do remetente ou do destinatario; III - a data de emissao ou de saida."

    Public Const Mensagem_Justificativa_Curta As String = "O campo 'Justificativa' deve ter pelo menos 15 caracteres. Favor corrigir."

    Private _Documento As Movimento_Documentos_Fiscais

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The kind of event the screen works on (cancellation or correction letter).</summary>
    Public Property Tipo_Evento As Tipo_Evento = Tipo_Evento.Cancelamento

    ''' <summary>The movement whose note the events belong to.</summary>
    Public Property Controlador_Movimento As Classe_Movimento

    Public ReadOnly Property Condicao_Uso As String
        Get
            Return Condicao_Uso_Carta_Correcao
        End Get
    End Property

    ''' <summary>
    ''' Reads the movement's note of the kind given (NFC-e model 65, else NF-e model 55), which becomes the movement's
    ''' document (Controlador_Documentos_Fiscais.Linha) the screens read, and its last event of the type set, or starts a
    ''' new event of the note.
    ''' </summary>
    Public Sub Encontra_NFe(Identificacao As Identificacao_Documento)
        If Controlador_Movimento Is Nothing OrElse Controlador_Movimento.Linha Is Nothing Then Throw New InvalidOperationException("Encontre a movimentação da nota.")
        Dim Ordem_Movimento = Controlador_Movimento.Linha.Ordem
        Dim Modelo As String = If(Identificacao = Identificacao_Documento.NFCe, "65", "55")
        Dim Codigo_Evento As Integer = Tipo_Evento
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            _Documento = Contexto.Set(Of Movimento_Documentos_Fiscais)().
                            Where(Function(D) D.Ordem_Movimento = Ordem_Movimento AndAlso D.Modelo = Modelo).
                            OrderByDescending(Function(D) D.Ordem).FirstOrDefault()
            If _Documento IsNot Nothing Then Controlador_Movimento.Controlador_Documentos_Fiscais.Linha = _Documento
            Dim Chave = If(_Documento Is Nothing, "", _Documento.Chave_Acesso)
            Dim Ultimo = Contexto.Set(Of NFe_Eventos)().
                            Where(Function(E) E.Ordem_Movimento = Ordem_Movimento AndAlso E.Chave_NFe = Chave AndAlso E.Tipo_Evento = Codigo_Evento).
                            OrderByDescending(Function(E) E.Ordem).Select(Function(E) E.Ordem).FirstOrDefault()
            If Ultimo <> 0 AndAlso Acha1(Ultimo, Nothing, True) Then Exit Sub
        End Using
        Novo_Evento(1)
    End Sub

    ''' <summary>Starts a new correction letter of the same note, which replaces the last one once sent.</summary>
    Public Sub Limpar_Dados_Para_Nova_Carta_Correcao()
        Dim Sequencia = If(Linha Is Nothing, 0, Linha.Sequencia_Evento)
        Tipo_Evento = Tipo_Evento.Correcao
        Novo_Evento(If(Linha IsNot Nothing AndAlso String.IsNullOrEmpty(Linha.Protocolo_Evento), Sequencia, Sequencia + 1))
    End Sub

    Private Sub Novo_Evento(Sequencia As Integer)
        Nova_Linha()
        Linha.Ordem_Movimento = If(Controlador_Movimento Is Nothing OrElse Controlador_Movimento.Linha Is Nothing, 0, Controlador_Movimento.Linha.Ordem)
        Linha.Chave_NFe = If(_Documento Is Nothing, "", _Documento.Chave_Acesso)
        Linha.Tipo_Evento = Tipo_Evento
        Linha.Sequencia_Evento = Math.Max(1, Sequencia)
        Linha.Justificativa = ""
        Linha.Texto = ""
        Linha.Protocolo_Evento = ""
    End Sub

    ''' <summary>Sends the cancellation of the note with the justification typed.</summary>
    Public Sub Cancelar_NFe()
        Validar_Evento(Linha, Tipo_Evento.Cancelamento, If(_Documento Is Nothing, "", _Documento.Protocolo_Autorizacao))
        Enviar(Tipo_Evento.Cancelamento, If(_Documento Is Nothing, "", _Documento.Protocolo_Autorizacao))
        If _Documento IsNot Nothing Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Documento = Contexto.Set(Of Movimento_Documentos_Fiscais)().Find(_Documento.Ordem)
                If Documento IsNot Nothing Then
                    Documento.Documento_Cancelado = True
                    Contexto.SaveChanges()
                End If
            End Using
            _Documento.Documento_Cancelado = True
        End If
        ' The note's record is cancelled with the event sent, which the cancelled notes' XML export writes.
        Dim Chave = Linha.Chave_NFe
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Nota In Contexto.Set(Of View_Movimento_Resumo_NFe)().Where(Function(R) R.Chave_Acesso = Chave).ToList()
                Nota.Situacao = "C"
                Nota.XML_Cancelamento = Linha.XML
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>Sends the correction letter typed (Linha.Texto).</summary>
    Public Sub Enviar_Carta_Correcao_NFe()
        Validar_Evento(Linha, Tipo_Evento.Correcao, "")
        Enviar(Tipo_Evento.Correcao, "")
    End Sub

    ''' <summary>
    ''' Checks an event before it is sent: the note's key, the protocol of its authorisation (cancellation) and the
    ''' justification (15 to 255 characters) or the correction (15 to 1000 characters).
    ''' </summary>
    Public Shared Sub Validar_Evento(Evento As NFe_Eventos, Tipo As Tipo_Evento, Protocolo_Autorizacao As String)
        If Evento Is Nothing OrElse String.IsNullOrWhiteSpace(Evento.Chave_NFe) Then Throw New InvalidOperationException("A movimentação não tem NF-e autorizada.")
        If Not String.IsNullOrEmpty(Evento.Protocolo_Evento) Then Throw New InvalidOperationException("Este evento já foi registrado na SEFAZ.")
        If Tipo = Tipo_Evento.Cancelamento Then
            If String.IsNullOrWhiteSpace(Protocolo_Autorizacao) Then Throw New InvalidOperationException("A NF-e não foi autorizada; não há o que cancelar.")
            Dim Texto = If(Evento.Justificativa, "").Trim()
            If Texto.Length < 15 Then Throw New Campo_Incorreto("Justificativa", Mensagem_Justificativa_Curta)
            If Texto.Length > 255 Then Throw New Tamanho_String_Maior_Que_Permitido("Justificativa", 255)
        Else
            Dim Texto = If(Evento.Texto, "").Trim()
            If Texto.Length < 15 Then Throw New Campo_Incorreto("Correção", "A correção deve ter pelo menos 15 caracteres.")
            If Texto.Length > 1000 Then Throw New Tamanho_String_Maior_Que_Permitido("Correção", 1000)
        End If
    End Sub

    Private Sub Enviar(Tipo As Tipo_Evento, Protocolo_Autorizacao As String)
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim UF As String = Classe_Movimento_NFe.UF_Filial()
        Dim Producao As Boolean = Classe_Movimento_NFe.Producao_Filial()
        Linha.Tipo_Evento = Tipo
        Linha.XML = Classe_Movimento_NFe.Assinar_Filial(Montar_XML_Evento(Linha, Tipo, UF, CStr(Filial.CNPJ), Producao, Protocolo_Autorizacao, Date.Now), "infEvento")

        Dim Resposta = Enviar_Evento_SEFAZ(Linha.XML, UF, Producao)
        If Not Resposta.Registrado Then
            Throw New InvalidOperationException("A SEFAZ não registrou o evento: " & Resposta.Valor("cStat") & " - " & Resposta.Valor("xMotivo"))
        End If
        Linha.XML = Montar_procEventoNFe(Linha.XML, Resposta.XML)
        Linha.Codigo_Status = Resposta.Valor("cStat")
        Linha.Descricao_Status = Resposta.Valor("xMotivo")
        Linha.Protocolo_Evento = Resposta.Valor("nProt")
        Linha.Estado_Receptor = Resposta.Valor("cOrgao")
        Linha.xUF = UF
        Linha.xAmbiente = If(Resposta.Valor("tpAmb") = "1", "1 - Produção", "2 - Homologação")
        Dim Registro As Date
        Linha.Data_Recebimento_Evento = If(Date.TryParse(Resposta.Valor("dhRegEvento"), Registro), Registro, MSSQL_GetDate())
        Gravar_Linha()
    End Sub

    ''' <summary>
    ''' Sends an event (envEvento) to the SEFAZ of the state UF, in production or homologation, and returns its answer;
    ''' the cancellations and correction letters of the movements' notes and the manifestations of the notes received
    ''' are sent through it.
    ''' </summary>
    Friend Shared Function Enviar_Evento_SEFAZ(XML_Evento As String, UF As String, Producao As Boolean) As Retorno_Evento
        Return New Retorno_Evento(New Servico_NFe_SEFAZ().Enviar_Evento(XML_Evento, UF, Producao))
    End Function

    ''' <summary>
    ''' The SEFAZ's answer to an event: as it came (XML) and the fields of its retEvento, read when first asked;
    ''' Registrado when the SEFAZ registered the event (cStat 135 or 136).
    ''' </summary>
    Public Class Retorno_Evento
        Private ReadOnly _Documento As Lazy(Of XDocument)

        Public Sub New(Resposta As String)
            XML = Resposta
            _Documento = New Lazy(Of XDocument)(Function() XDocument.Parse(Resposta))
        End Sub

        Public ReadOnly Property XML As String

        ''' <summary>A field of the answer's retEvento (cStat, xMotivo, nProt ...); Nothing when it has none.</summary>
        Public Function Valor(Nome As String) As String
            Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
            Return _Documento.Value.Descendants(N + "retEvento").Descendants(N + Nome).Select(Function(E) E.Value).FirstOrDefault()
        End Function

        Public ReadOnly Property Registrado As Boolean
            Get
                Dim cStat As String = Valor("cStat")
                Return cStat = "135" OrElse cStat = "136"
            End Get
        End Property
    End Class

    ''' <summary>The event registered as it is distributed (procEventoNFe): the signed event with the SEFAZ's answer (retEvento).</summary>
    Public Shared Function Montar_procEventoNFe(XML_Evento As String, XML_Resposta As String) As String
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Return New XElement(N + "procEventoNFe", New XAttribute("versao", "1.00"), XDocument.Parse(XML_Evento).Descendants(N + "evento").First(),
                            XDocument.Parse(XML_Resposta).Descendants(N + "retEvento").First()).ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>The event of the note (envEvento) with its detail: the justification of a cancellation or the text of a correction letter.</summary>
    Public Shared Function Montar_XML_Evento(Evento As NFe_Eventos, Tipo As Tipo_Evento, UF As String, CNPJ As String,
                                             Producao As Boolean, Protocolo_Autorizacao As String, Data_Hora As DateTimeOffset) As XDocument
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Dim Codigo As String = CInt(Tipo).ToString()
        Dim Id = "ID" & Codigo & Evento.Chave_NFe & Evento.Sequencia_Evento.ToString("00")
        Dim Detalhe As XElement
        If Tipo = Tipo_Evento.Cancelamento Then
            Detalhe = New XElement(N + "detEvento", New XAttribute("versao", "1.00"),
                          New XElement(N + "descEvento", "Cancelamento"),
                          New XElement(N + "nProt", Protocolo_Autorizacao),
                          New XElement(N + "xJust", Evento.Justificativa.Trim()))
        Else
            Detalhe = New XElement(N + "detEvento", New XAttribute("versao", "1.00"),
                          New XElement(N + "descEvento", "Carta de Correcao"),
                          New XElement(N + "xCorrecao", Evento.Texto.Trim()),
                          New XElement(N + "xCondUso", Condicao_Uso_Carta_Correcao))
        End If
        Return New XDocument(New XDeclaration("1.0", "UTF-8", Nothing),
            New XElement(N + "envEvento", New XAttribute("versao", "1.00"),
                New XElement(N + "idLote", "1"),
                New XElement(N + "evento", New XAttribute("versao", "1.00"),
                    New XElement(N + "infEvento", New XAttribute("Id", Id),
                        New XElement(N + "cOrgao", Classe_Movimento_NFe.Codigo_UF(UF)),
                        New XElement(N + "tpAmb", If(Producao, "1", "2")),
                        New XElement(N + "CNPJ", New String(If(CNPJ, "").Where(AddressOf Char.IsDigit).ToArray())),
                        New XElement(N + "chNFe", Evento.Chave_NFe),
                        New XElement(N + "dhEvento", Data_Hora.ToString("yyyy-MM-ddTHH:mm:sszzz")),
                        New XElement(N + "tpEvento", Codigo),
                        New XElement(N + "nSeqEvento", Evento.Sequencia_Evento),
                        New XElement(N + "verEvento", "1.00"),
                        Detalhe))))
    End Function

End Class
