Imports System.IO
Imports System.IO.Compression
Imports System.Linq.Expressions
Imports System.Windows.Controls
Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The NF-e addressed to the branch (table NFe_Destinadas_Notas). Consultar_Sefaz asks the SEFAZ distribution
''' (Servico_NFe_SEFAZ.Distribuicao_DFe) for the documents of the branch's CNPJ and keeps each note received;
''' Download_NFe asks the whole note of the current one by its key. A request the SEFAZ does not answer returns its
''' message and changes nothing. Buscar_Registros lists the notes kept, Localizar_Registro reads one and
''' Exportar_XML_NFe writes a downloaded note's XML to a file. Controlador_Eventos holds its manifestation, which
''' Enviar_Manifestacao sends.
''' </summary>
Public Class Classe_NFe_Destinadas_Notas
    Inherits S9Classe_Dados(Of NFe_Destinadas_Notas)

    ''' <summary>The situation of the manifestation of a note received (none yet).</summary>
    Public Const Sem_Manifestacao As String = "0"

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Controlador_Eventos As New Classe_NFe_Destinadas_Notas_Eventos

    ''' <summary>The status of the last download (or why it failed).</summary>
    Public Property Informacoes_Download As String
    Public Property Download_XML_Envio As String
    Public Property Download_XML_Retorno As String

    ''' <summary>Asks the SEFAZ for the documents addressed to the branch and keeps the notes received.</summary>
    Public Async Function Consultar_Sefaz() As Task(Of String)
        Dim Resposta As XDocument
        Try
            Resposta = Await Task.Run(Function() Distribuicao(New XElement(XName.Get("distNSU", Classe_Movimento_NFe.Namespace_NFe),
                                                                    New XElement(XName.Get("ultNSU", Classe_Movimento_NFe.Namespace_NFe), "000000000000000")), Nothing))
        Catch ex As Servico_NFe_SEFAZ.Sem_Comunicacao
            Return ex.Message
        End Try
        Return Gravar_Documentos(Resposta)
    End Function

    ''' <summary>Asks the SEFAZ for the whole XML of the current note by its key.</summary>
    Public Async Function Download_NFe() As Task(Of String)
        Dim Chave = If(Linha Is Nothing, "", Linha.Chave_NFe)
        Dim Resposta As XDocument
        Try
            Resposta = Await Task.Run(Function() Distribuicao(New XElement(XName.Get("consChNFe", Classe_Movimento_NFe.Namespace_NFe),
                                                                    New XElement(XName.Get("chNFe", Classe_Movimento_NFe.Namespace_NFe), Chave)), Me))
        Catch ex As Servico_NFe_SEFAZ.Sem_Comunicacao
            Informacoes_Download = ex.Message
            Return ex.Message
        End Try
        Informacoes_Download = Gravar_Documentos(Resposta)
        If Linha IsNot Nothing Then Acha1(Linha.Ordem, Nothing, True)
        Return Informacoes_Download
    End Function

    Private Function Distribuicao(Pedido As XElement, Download As Classe_NFe_Destinadas_Notas) As XDocument
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim UF As String = Classe_Movimento_NFe.UF_Filial()
        Dim Producao As Boolean = Classe_Movimento_NFe.Producao_Filial()
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Dim Envio = New XElement(N + "distDFeInt", New XAttribute("versao", "1.01"),
                        New XElement(N + "tpAmb", If(Producao, "1", "2")),
                        New XElement(N + "cUFAutor", Classe_Movimento_NFe.Codigo_UF(UF)),
                        New XElement(N + "CNPJ", New String(If(CStr(Filial.CNPJ), "").Where(AddressOf Char.IsDigit).ToArray())),
                        Pedido).ToString()
        If Download IsNot Nothing Then Download.Download_XML_Envio = Envio
        Dim Retorno = New Servico_NFe_SEFAZ().Distribuicao_DFe(Envio, UF, Producao)
        If Download IsNot Nothing Then Download.Download_XML_Retorno = Retorno
        Return XDocument.Parse(Retorno)
    End Function

    ''' <summary>
    ''' Keeps each note of the answer (retDistDFeInt, cStat 138) by its key: a summary (resNFe) with its situation, a
    ''' whole note (procNFe) as its zipped XML. Returns the SEFAZ's reason when it sent no document.
    ''' </summary>
    Private Function Gravar_Documentos(Resposta As XDocument) As String
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Dim Valor = Function(Nome As String) Resposta.Root.Element(N + Nome)?.Value
        If Valor("cStat") <> "138" Then Return "SEFAZ: " & Valor("cStat") & " - " & Valor("xMotivo")
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Documento In Resposta.Descendants(N + "docZip")
                Dim XML = XDocument.Parse(Descompactar(Documento.Value))
                Dim Chave = XML.Descendants(N + "chNFe").Select(Function(E) E.Value).FirstOrDefault()
                If String.IsNullOrEmpty(Chave) Then Continue For
                Dim Nota = Contexto.Set(Of NFe_Destinadas_Notas)().FirstOrDefault(Function(D) D.Chave_NFe = Chave)
                If Nota Is Nothing Then
                    Nota = New NFe_Destinadas_Notas With {.Chave_NFe = Chave, .Codigo_Situacao_Manifestacao = Sem_Manifestacao}
                    Contexto.Set(Of NFe_Destinadas_Notas)().Add(Nota)
                End If
                Preencher_Emitente(Nota, XML)
                If CStr(Documento.Attribute("schema")).StartsWith("procNFe") Then
                    Nota.NFe_Zip = Documento.Value
                    Nota.Tem_NFe = True
                Else
                    Nota.Codigo_Situacao_NFe = XML.Descendants(N + "cSitNFe").Select(Function(E) E.Value).FirstOrDefault()
                End If
            Next
            Contexto.SaveChanges()
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' The note's number, series and state (of its key), kind, issuer, value and issue (of the summary, resNFe, or the
    ''' whole note) as the lists show them.
    ''' </summary>
    Public Shared Sub Preencher_Emitente(Nota As NFe_Destinadas_Notas, XML As XDocument)
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Dim Valor = Function(Nome As String) XML.Descendants(N + Nome).Select(Function(E) E.Value).FirstOrDefault()
        Dim Chave = If(Nota.Chave_NFe, "")
        If Chave.Length = 44 Then
            Nota.Serie = CInt(Chave.Substring(22, 3)).ToString()
            Nota.Numero = CInt(Chave.Substring(25, 9)).ToString()
            Nota.Abreviacao_Estado_Terceiro = Ambiente.Estados_Brasil.FirstOrDefault(Function(UF) Classe_Movimento_NFe.Codigo_UF(UF).ToString() = Chave.Substring(0, 2))
        End If
        Nota.ID_Terceiro = If(Valor("CNPJ"), Valor("CPF"))
        Nota.Nome_Terceiro = Valor("xNome")
        Nota.Abreviacao_Tipo_NFe = If(Valor("tpNF") = "0", "E", If(Valor("tpNF") = "1", "S", ""))
        Dim Total As Decimal
        If Decimal.TryParse(Valor("vNF"), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, Total) Then Nota.Valor_Final = Total
        Dim Emissao As DateTimeOffset
        If DateTimeOffset.TryParse(Valor("dhEmi"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Emissao) Then Nota.Data_Emissao_ISTR = Emissao.DateTime
    End Sub

    Friend Shared Function Descompactar(Base64 As String) As String
        Using Entrada As New GZipStream(New MemoryStream(Convert.FromBase64String(Base64)), CompressionMode.Decompress),
              Leitor As New StreamReader(Entrada)
            Return Leitor.ReadToEnd()
        End Using
    End Function

    ''' <summary>Lists the notes kept.</summary>
    Public Async Function Buscar_Registros() As Task(Of String)
        Try
            Dim Notas = Await Task.Run(Function()
                                           Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                               Return Contexto.Set(Of NFe_Destinadas_Notas)().AsNoTracking().OrderByDescending(Function(D) D.Ordem).ToList()
                                           End Using
                                       End Function)
            Inicia_Lista_Nao_Editavel(Notas)
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function

    Public Async Function Localizar_Registro(Ordem As Integer) As Task(Of String)
        Dim Achou = Await Task.Run(Function() Acha1(Ordem, Nothing, True))
        Return If(Achou, "", "NF-e não encontrada.")
    End Function

    ''' <summary>
    ''' Lists the notes kept that meet the header criteria (Cabecalho: period, situation) and the item criteria (Itens),
    ''' newest first or by the member Ordenacao when given.
    ''' </summary>
    Public Sub Buscar_Dados_Consulta_SQL(Cabecalho As Expression(Of Func(Of NFe_Destinadas_Notas, Boolean)), Ordenacao As String,
                                         Itens As Expression(Of Func(Of NFe_Destinadas_Notas, Boolean)))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Notas = Consulta_Criterios(Contexto, Cabecalho, Itens).OrderByDescending(Function(D) D.Ordem).ToList()
            If Not String.IsNullOrEmpty(Ordenacao) Then Notas = Notas.OrderBy(Function(D) GetType(NFe_Destinadas_Notas).GetProperty(Ordenacao).GetValue(D)).ToList()
            Inicia_Lista_Nao_Editavel(Notas)
        End Using
    End Sub

    ''' <summary>Reads the note Ordem as the current one, when it meets the criteria of the list.</summary>
    Public Sub Localizar_Dado_SQL(Ordem As Integer, Cabecalho As Expression(Of Func(Of NFe_Destinadas_Notas, Boolean)), Ordenacao As String,
                                  Itens As Expression(Of Func(Of NFe_Destinadas_Notas, Boolean)))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Not Consulta_Criterios(Contexto, Cabecalho, Itens).Any(Function(D) D.Ordem = Ordem) Then Exit Sub
        End Using
        Acha1(Ordem, Nothing, True)
    End Sub

    Private Shared Function Consulta_Criterios(Contexto As S9DbContext, Cabecalho As Expression(Of Func(Of NFe_Destinadas_Notas, Boolean)),
                                               Itens As Expression(Of Func(Of NFe_Destinadas_Notas, Boolean))) As IQueryable(Of NFe_Destinadas_Notas)
        Dim Consulta = Contexto.Set(Of NFe_Destinadas_Notas)().AsNoTracking().AsQueryable()
        If Cabecalho IsNot Nothing Then Consulta = Consulta.Where(Cabecalho)
        If Itens IsNot Nothing Then Consulta = Consulta.Where(Itens)
        Return Consulta
    End Function

    ''' <summary>Writes the note's XML (Exportar_XML_NFe) and tells the result on the screen, the focus back on Foco.</summary>
    Public Async Sub Exportar_XML_NFe(Tela_Raiz As Grid, Tela_Em_Si As Grid, Foco As Control, Item As NFe_Destinadas_Notas)
        Dim Mensagem = Await Exportar_XML_NFe(Item)
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Foco)
    End Sub

    ''' <summary>Writes the XML of a downloaded note to the user's documents folder, named by its key.</summary>
    Public Async Function Exportar_XML_NFe(Item As NFe_Destinadas_Notas) As Task(Of String)
        If Item Is Nothing OrElse String.IsNullOrEmpty(Item.NFe_Zip) Then Return "A NF-e ainda não foi baixada."
        Dim Arquivo = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Item.Chave_NFe & "-nfe.xml")
        Await Task.Run(Sub() File.WriteAllText(Arquivo, Descompactar(Item.NFe_Zip)))
        Return "XML exportado em " & Arquivo & "."
    End Function

    ''' <summary>
    ''' Sends the manifestation event built for the current note (Controlador_Eventos.Linha.Xml_Evento) to the SEFAZ and
    ''' keeps its answer (Xml_Retorno); registered (cStat 135 or 136) the event is written and the note takes the
    ''' situation of its kind (Situacoes_Manifestacao). Returns what the SEFAZ answered, or why it could not be reached.
    ''' </summary>
    Public Async Function Enviar_Manifestacao() As Task(Of String)
        Dim Evento = Controlador_Eventos.Linha
        If Evento Is Nothing OrElse String.IsNullOrEmpty(Evento.Xml_Evento) Then Return "Gere o evento da manifestação antes de enviá-lo."
        Dim UF As String = Classe_Movimento_NFe.UF_Filial()
        Dim Producao As Boolean = Classe_Movimento_NFe.Producao_Filial()
        Dim Resposta As Classe_NFe_Eventos.Retorno_Evento
        Try
            Resposta = Await Task.Run(Function() Classe_NFe_Eventos.Enviar_Evento_SEFAZ(Evento.Xml_Evento, UF, Producao))
        Catch ex As Exception
            Return ex.Message
        End Try
        Evento.Xml_Retorno = Resposta.XML
        If Not Resposta.Registrado Then Return "A SEFAZ não registrou a manifestação: " & Resposta.Valor("cStat") & " - " & Resposta.Valor("xMotivo")
        Linha.Codigo_Situacao_Manifestacao = CInt(Classe_NFe_Destinadas_Notas_Eventos.Situacoes_Manifestacao(Controlador_Eventos.Evento_Manifestacao_Destinatario)).ToString()
        Await Task.Run(Sub()
                           Controlador_Eventos.Gravar_Linha()
                           Gravar_Linha()
                       End Sub)
        Return "Manifestação registrada: " & Resposta.Valor("xMotivo")
    End Function

End Class
