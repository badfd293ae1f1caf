Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The NFS-e (service invoices) of the movements (table View_Movimento_Resumo_NFSe): the search of the notes of a
''' period and customer, the notes selected on the screen, the RPS of a movement made from its services and sent to
''' the city (Gerar_RPS_Movimento, Enviar_NFSe_Movimento), the query of the city's answer to the RPS sent
''' (Servico_NFSe_Prefeitura; the number, verification code and link written once authorised) and the opening of an authorised
''' NFS-e at the city's portal.
''' </summary>
Public Class Classe_Movimento_NFSe
    Inherits S9Classe_Dados(Of View_Movimento_Resumo_NFSe)

    Public Event Busca_Concluida()

    Private _Item_Selecionado As View_Movimento_Resumo_NFSe
    Private _Mensagem As String = ""
    Private _Controlador_Filtro As Classe_Movimento_NFe.Filtro_NFe

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Property Item_Selecionado As View_Movimento_Resumo_NFSe
        Get
            Return _Item_Selecionado
        End Get
        Set(value As View_Movimento_Resumo_NFSe)
            _Item_Selecionado = value
            Envia_Propriedade_Alterada("Item_Selecionado")
        End Set
    End Property

    Public ReadOnly Property Lista_Selecionada As New List(Of View_Movimento_Resumo_NFSe)

    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            _Mensagem = value
            Envia_Propriedade_Alterada("Mensagem")
        End Set
    End Property

    ''' <summary>How the last sending or e-mail ended, as the screens tell it.</summary>
    Public Property Mensagem_Final As String = ""

    Public Property Serializa_Rapido As Boolean

    ''' <summary>The file that keeps the filters while the screen is left.</summary>
    Public ReadOnly Property Arquivo_Serializacao As String
        Get
            Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "S9", "Classe_Movimento_NFSe_" & Ambiente.Usuario_Atual.Instancia.Ordem & ".xml")
        End Get
    End Property

    Public Function Serializar() As Threading.Tasks.Task
        Return Threading.Tasks.Task.Run(Sub() Extensoes.Serializar_Objeto(Me, Arquivo_Serializacao))
    End Function

    ''' <summary>The errors of the last query, one line per note.</summary>
    Public ReadOnly Property Lista_Erros As New System.Collections.ObjectModel.ObservableCollection(Of String)

    ''' <summary>The grey wait overlay of the sending screen is shown while set.</summary>
    Public Property Mostrar_Espera_Cinza As Boolean

    Public ReadOnly Property Controlador_Filtro As Classe_Movimento_NFe.Filtro_NFe
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_Movimento_NFe.Filtro_NFe(Conexao)
            Return _Controlador_Filtro
        End Get
    End Property

    ''' <summary>
    ''' Searches the notes within the filters, newest first, after the exits waiting for their NFS-e (Movimentos_Sem_NFSe),
    ''' and raises Busca_Concluida.
    ''' </summary>
    Public Sub Atualiza_Lista_NFSe()
        Inicia_Lista_Nao_Editavel(Movimentos_Sem_NFSe(), Sem_Notificacao:=True)
        Dim Consulta As IQueryable(Of View_Movimento_Resumo_NFSe) = Contexto_Lista.Set(Of View_Movimento_Resumo_NFSe)()
        Dim F = Controlador_Filtro
        If F.Data_Inicio.HasValue Then
            Dim Inicio As Date = F.Data_Inicio.Value.Date
            Consulta = Consulta.Where(Function(N) N.Data_Emissao >= Inicio)
        End If
        If F.Data_Fim.HasValue Then
            Dim Fim As Date = F.Data_Fim.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(N) N.Data_Emissao < Fim)
        End If
        Dim Cli_For As Integer = CInt(Val(If(F.Detalhe_Cli_For.Valor_Salvar, 0)))
        If Cli_For <> 0 Then Consulta = Consulta.Where(Function(N) N.Ordem_Cli_For = Cli_For)
        If F.Somente_Pendentes Then Consulta = Consulta.Where(Function(N) N.Situacao Is Nothing OrElse N.Situacao = "" OrElse N.Situacao = "E")
        Executa_Pesquisa(Consulta.OrderByDescending(Function(N) N.Sequencia), 1, True, Acrescentar:=True)
        RaiseEvent Busca_Concluida()
    End Sub

    ''' <summary>
    ''' The exits of the current branch within the filters (period by the movement's date, customer) whose NFS-e data
    ''' were saved and that have no NFS-e yet, newest first, each as a note to send (Ordem 0): the sending makes its RPS.
    ''' </summary>
    Private Function Movimentos_Sem_NFSe() As List(Of View_Movimento_Resumo_NFSe)
        Dim Filial As Integer = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        Dim Com_NFSe = Contexto_Lista.Set(Of View_Movimento_Resumo_NFSe)().Select(Function(N) N.Ordem_Movimento)
        Dim Com_Dados = Contexto_Lista.Set(Of Movimento_Dados_NFSe)().Select(Function(D) D.Ordem_Movimento)
        Dim Consulta = From M In Contexto_Lista.Set(Of Movimento)() Join P In Contexto_Lista.Set(Of View_Movimento_Pesquisa)() On P.Ordem_Movimento Equals M.Ordem
                       Where M.Entrada_Saida = "S" AndAlso M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso Not M.Invalido AndAlso
                             Com_Dados.Contains(M.Ordem) AndAlso Not Com_NFSe.Contains(M.Ordem)
                       Select M, P.Nome
        Dim F = Controlador_Filtro
        Dim Inicio As Date? = F.Data_Inicio?.Date, Fim As Date? = F.Data_Fim?.Date.AddDays(1)
        If Inicio.HasValue Then Consulta = Consulta.Where(Function(L) L.M.Data >= Inicio.Value)
        If Fim.HasValue Then Consulta = Consulta.Where(Function(L) L.M.Data < Fim.Value)
        Dim Cli_For As Integer = CInt(Val(If(F.Detalhe_Cli_For.Valor_Salvar, 0)))
        If Cli_For <> 0 Then Consulta = Consulta.Where(Function(L) L.M.Ordem_Cli_For = Cli_For)
        Return Consulta.OrderByDescending(Function(L) L.M.Sequencia).AsEnumerable().
            Select(Function(L) New View_Movimento_Resumo_NFSe With {.Ordem_Movimento = L.M.Ordem, .Sequencia = L.M.Sequencia, .Data_Emissao = L.M.Data, .Ordem_Cli_For = L.M.Ordem_Cli_For,
                                                                  .Cli_For_Nome = L.Nome, .Valor_Servicos = L.M.Preco_Final_Somado, .Situacao = ""}).ToList()
    End Function

    ''' <summary>Asks the city the answer to the RPS of the selected notes; the failures go to Lista_Erros.</summary>
    Public Sub Retorno()
        Lista_Erros.Clear()
        Dim Notas = If(Lista_Selecionada.Count > 0, Lista_Selecionada.ToList(), If(Item_Selecionado Is Nothing, New List(Of View_Movimento_Resumo_NFSe), New List(Of View_Movimento_Resumo_NFSe) From {Item_Selecionado}))
        If Notas.Count = 0 Then Throw New InvalidOperationException("Selecione uma NFS-e.")
        For Each Nota In Notas
            Mensagem = "Consultando o RPS " & Nota.Numero_RPS
            Try
                If Not Gravar_Retorno(Nota) Then Throw New InvalidOperationException(Sem_Autorizacao)
            Catch ex As Exception
                Lista_Erros.Add("RPS " & Nota.Numero_RPS & ": " & ex.Message)
            End Try
        Next
        Mensagem = ""
    End Sub

    Private Const Sem_Autorizacao As String = "A prefeitura ainda não autorizou o RPS."

    ''' <summary>Asks the city the answer to the note's RPS and writes its NFS-e (A); False when the city has none yet.</summary>
    Private Function Gravar_Retorno(Nota As View_Movimento_Resumo_NFSe) As Boolean
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim Resposta = System.Xml.Linq.XDocument.Parse(New Servico_NFSe_Prefeitura().Consultar_Lote_RPS(Nota.Numero_RPS, If(Filial Is Nothing, "", CStr(Filial.CNPJ))))
        Dim InfNfse = Resposta.Descendants().FirstOrDefault(Function(E) E.Name.LocalName = "InfNfse")
        If InfNfse Is Nothing Then Return False
        Dim Valor = Function(Nome As String) If(InfNfse.Elements().FirstOrDefault(Function(E) E.Name.LocalName = Nome)?.Value, "")
        ' The note's address at the city's portal, as the city gives it (its own field, else in the other information).
        Dim Link = {"UrlNfse", "LinkNota", "OutrasInformacoes"}.Select(Valor).FirstOrDefault(Function(V) V.StartsWith("http"))
        Gravar_Autorizacao(Nota, Valor("Numero"), Valor("CodigoVerificacao"), Link)
        Return True
    End Function

    ''' <summary>
    ''' Sends to the city the RPS (made again from its movement) of the selected notes not yet authorised, each taking the
    ''' city's answer; the failures go to Lista_Erros.
    ''' </summary>
    Public Sub Enviar_NFSe_Selecionadas()
        Lista_Erros.Clear()
        For Each Nota In If(Lista_Selecionada.Count > 0, Lista_Selecionada.ToList(), If(Item_Selecionado Is Nothing, New List(Of View_Movimento_Resumo_NFSe), New List(Of View_Movimento_Resumo_NFSe) From {Item_Selecionado}))
            Mensagem = "Enviando o RPS " & Nota.Numero_RPS
            Try
                If Nota.Situacao = "A" Then Throw New InvalidOperationException("A NFS-e já está autorizada.")
                Dim XML = Gerar_RPS_Movimento(Nota.Ordem_Movimento)
                ' The grid's row is the RPS made (a sale waiting for its NFS-e has none before).
                JaltaRio_Funcoes.Objetos.Transfere_Dados(Item_Selecionado, Nota)
                Enviar_RPS(XML, Nota)
            Catch ex As Exception
                Lista_Erros.Add("RPS " & Nota.Numero_RPS & ": " & ex.Message)
            End Try
        Next
        Mensagem = ""
    End Sub

    Private Sub Gravar_Autorizacao(Nota As View_Movimento_Resumo_NFSe, Numero As String, Codigo As String, Link As String)
        Gravar_Nota(Nota, Sub(R)
                              R.Numero_NFSe = Numero
                              R.Codigo_Verificacao = Codigo
                              R.Link = Link
                              R.Situacao = "A"
                          End Sub)
    End Sub

    ''' <summary>
    ''' Applies Alterar to the note's stored row, which is saved, and then to the note itself. False, the note left as
    ''' it is, when its row is no longer stored.
    ''' </summary>
    Private Function Gravar_Nota(Nota As View_Movimento_Resumo_NFSe, Alterar As Action(Of View_Movimento_Resumo_NFSe)) As Boolean
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Ordem As Integer = Nota.Ordem
            Dim Gravada = Contexto.Set(Of View_Movimento_Resumo_NFSe)().FirstOrDefault(Function(R) R.Ordem = Ordem)
            If Gravada Is Nothing Then Return False
            Alterar(Gravada)
            Contexto.SaveChanges()
        End Using
        Alterar(Nota)
        Return True
    End Function

    ''' <summary>Opens the authorised NFS-e of the movement at the city's portal (its Link).</summary>
    Public Sub Gerar_Danfe(Ordem_Movimento As Integer, Caminho As String)
        If Not Acha1(Function(N) N.Ordem_Movimento = Ordem_Movimento, Nothing, True) Then Throw New InvalidOperationException("A NFS-e do movimento não foi encontrada.")
        If String.IsNullOrEmpty(Linha.Numero_NFSe) Then Throw New InvalidOperationException("A NFS-e não foi autorizada.")
        If String.IsNullOrEmpty(Linha.Link) Then Throw New InvalidOperationException("A prefeitura não informou o endereço da NFS-e.")
        Process.Start(Linha.Link)
    End Sub

#Region "RPS"
    Public Const Namespace_ABRASF As String = "http://www.abrasf.org.br/nfse.xsd"

    ''' <summary>
    ''' The batch (EnviarLoteRpsEnvio, ABRASF layout) with the RPS of a movement's services: the RPS number, issue date
    ''' and competence, the services' value (each service's total with discount) with the ISS rate, value and retention
    ''' of the movement's NFS-e data, its service list item, city taxation code and description (else the services'
    ''' names), the city of the service, the provider's CNPJ and the taker (CPF or CNPJ and name).
    ''' </summary>
    Public Shared Function Montar_XML_RPS(Nota As View_Movimento_Resumo_NFSe, Dados As Movimento_Dados_NFSe, Servicos As IEnumerable(Of View_Movimento_Prod_Serv),
                                          Tomador As Cli_For, CNPJ_Prestador As String, Codigo_Municipio As String) As XDocument
        Dim N As XNamespace = Namespace_ABRASF
        Dim Cultura = Globalization.CultureInfo.InvariantCulture
        Dim Texto2 = Function(V As Decimal) Math.Round(V, 2, MidpointRounding.AwayFromZero).ToString("0.00", Cultura)
        Dim Digitos = Function(Texto As String) JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(Texto, ""))
        Dim Lista = Servicos.ToList()
        If Lista.Count = 0 Then Throw New InvalidOperationException("O movimento não tem serviços para o RPS.")
        If Dados Is Nothing OrElse String.IsNullOrWhiteSpace(Dados.Item_Lista_Servico) Then Throw New InvalidOperationException("Informe os dados da NFS-e do movimento (item da lista de serviços).")
        Dim Valor As Decimal = Lista.Sum(Function(S) Math.Round(S.Quantidade * S.Preco_Unitario, 2, MidpointRounding.AwayFromZero) - S.Desconto_Valor)
        Nota.Valor_Servicos = Valor
        Dim Emissao As Date = If(Nota.Data_Emissao, Date.Now)
        Dim Discriminacao As String = If(String.IsNullOrWhiteSpace(Dados.Discriminacao), String.Join("; ", Lista.Select(Function(S) S.Nome)), Dados.Discriminacao)
        Dim Documento_Tomador As String = If(Tomador Is Nothing, "", If(Digitos(Tomador.CNPJ) <> "", Digitos(Tomador.CNPJ), Digitos(Tomador.CPF)))
        Dim Tomador_XML As New XElement(N + "Tomador")
        If Documento_Tomador <> "" Then
            Tomador_XML.Add(New XElement(N + "IdentificacaoTomador", New XElement(N + "CpfCnpj", New XElement(N + If(Documento_Tomador.Length = 14, "Cnpj", "Cpf"), Documento_Tomador))))
        End If
        If Tomador IsNot Nothing Then Tomador_XML.Add(New XElement(N + "RazaoSocial", Tomador.Nome))
        Dim Declaracao As New XElement(N + "InfDeclaracaoPrestacaoServico", New XAttribute("Id", "R" & Nota.Numero_RPS),
            New XElement(N + "Rps",
                New XElement(N + "IdentificacaoRps", New XElement(N + "Numero", Nota.Numero_RPS), New XElement(N + "Serie", "1"), New XElement(N + "Tipo", "1")),
                New XElement(N + "DataEmissao", Emissao.ToString("yyyy-MM-dd")),
                New XElement(N + "Status", "1")),
            New XElement(N + "Competencia", Emissao.ToString("yyyy-MM-dd")),
            New XElement(N + "Servico",
                New XElement(N + "Valores", New XElement(N + "ValorServicos", Texto2(Valor)),
                             New XElement(N + "ValorIss", Texto2(Valor * Dados.Aliquota_ISS / 100D)),
                             New XElement(N + "Aliquota", (Dados.Aliquota_ISS / 100D).ToString("0.0000", Cultura))),
                New XElement(N + "IssRetido", If(Dados.ISS_Retido, "1", "2")),
                New XElement(N + "ItemListaServico", Dados.Item_Lista_Servico),
                New XElement(N + "CodigoTributacaoMunicipio", If(Dados.Codigo_Tributacao_Municipio, "")),
                New XElement(N + "Discriminacao", Discriminacao),
                New XElement(N + "CodigoMunicipio", If(Codigo_Municipio, "")),
                New XElement(N + "ExigibilidadeISS", "1")),
            New XElement(N + "Prestador", New XElement(N + "CpfCnpj", New XElement(N + "Cnpj", Digitos(CNPJ_Prestador)))),
            Tomador_XML,
            New XElement(N + "OptanteSimplesNacional", "2"),
            New XElement(N + "IncentivoFiscal", "2"))
        Return New XDocument(New XElement(N + "EnviarLoteRpsEnvio",
            New XElement(N + "LoteRps", New XAttribute("Id", "L" & Nota.Numero_RPS), New XAttribute("versao", "2.02"),
                New XElement(N + "NumeroLote", Nota.Numero_RPS),
                New XElement(N + "CpfCnpj", New XElement(N + "Cnpj", Digitos(CNPJ_Prestador))),
                New XElement(N + "QuantidadeRps", 1),
                New XElement(N + "ListaRps", New XElement(N + "Rps", Declaracao)))))
    End Function

    ''' <summary>
    ''' Makes the RPS of the movement: its note row (View_Movimento_Resumo_NFSe, with the next RPS number the first
    ''' time) with the movement's sequence, customer and date, and the batch built from its services and NFS-e data
    ''' (Montar_XML_RPS); returns the batch's XML, the row being Item_Selecionado.
    ''' </summary>
    Public Function Gerar_RPS_Movimento(Ordem_Movimento As Integer) As String
        Dim Servico As String = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Movimento = Contexto.Set(Of Movimento)().FirstOrDefault(Function(M) M.Ordem = Ordem_Movimento)
            If Movimento Is Nothing Then Throw New InvalidOperationException("Grave a movimentação antes de enviar a NFS-e.")
            Dim Servicos = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().Where(Function(I) I.Ordem_Movimento = Ordem_Movimento AndAlso I.Tipo = Servico AndAlso Not I.Linha_Excluida).
                               OrderBy(Function(I) I.Numero_Linha).ToList()
            Dim Dados = Contexto.Set(Of Movimento_Dados_NFSe)().AsNoTracking().FirstOrDefault(Function(D) D.Ordem_Movimento = Ordem_Movimento)
            Dim Ordem_Cli_For As Integer = Movimento.Ordem_Cli_For
            Dim Tomador = Contexto.Set(Of Cli_For)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Ordem_Cli_For)
            Dim Ordem_Cidade As Integer = CInt(Filial.Ordem_Cidade)
            Dim Municipio = Contexto.Set(Of Cidades)().Where(Function(C) C.Ordem = Ordem_Cidade).Select(Function(C) C.Cod_Ibge).FirstOrDefault()
            Dim Notas = Contexto.Set(Of View_Movimento_Resumo_NFSe)()
            Dim Nota = Notas.FirstOrDefault(Function(R) R.Ordem_Movimento = Ordem_Movimento)
            If Nota Is Nothing Then
                Dim Ultimo As Integer? = Notas.Max(Function(R) CType(R.Numero_RPS, Integer?))
                Nota = Notas.Add(New View_Movimento_Resumo_NFSe With {.Ordem_Movimento = Ordem_Movimento, .Numero_RPS = If(Ultimo, 0) + 1, .Situacao = ""})
            End If
            If Nota.Situacao = "A" Then Throw New InvalidOperationException("A NFS-e já está autorizada.")
            With Nota
                .Sequencia = Movimento.Sequencia
                .Data_Emissao = Date.Now
                .Ordem_Cli_For = Ordem_Cli_For
                .Cli_For_Nome = If(Tomador Is Nothing, "", Tomador.Nome)
            End With
            Dim XML = Montar_XML_RPS(Nota, Dados, Servicos, Tomador, CStr(Filial.CNPJ), Municipio).ToString(SaveOptions.DisableFormatting)
            Contexto.SaveChanges()
            Item_Selecionado = Nota
            Return XML
        End Using
    End Function

    ''' <summary>
    ''' Makes the RPS of the movement (Gerar_RPS_Movimento) and sends it to the city; the failure (the city's refusal)
    ''' is kept in the note (E) and in Lista_Erros.
    ''' </summary>
    Public Sub Enviar_NFSe_Movimento(Ordem_Movimento As Integer)
        Lista_Erros.Clear()
        Mensagem = "Enviando o RPS"
        Try
            Enviar_RPS(Gerar_RPS_Movimento(Ordem_Movimento), Item_Selecionado)
        Catch ex As Exception
            Lista_Erros.Add(ex.Message)
        End Try
        Mensagem = ""
    End Sub

    ''' <summary>
    ''' Sends the batch of the note's RPS and writes the city's answer (Gravar_Retorno); a refusal is kept in the note (E)
    ''' with its reason and thrown, unless the city already made the NFS-e of the RPS, whose answer is written.
    ''' </summary>
    Private Sub Enviar_RPS(XML_Lote As String, Nota As View_Movimento_Resumo_NFSe)
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Try
            Call New Servico_NFSe_Prefeitura().Enviar_Lote_RPS(XML_Lote, Nota.Numero_RPS, If(Filial Is Nothing, "", CStr(Filial.CNPJ)))
        Catch ex As Exception
            If Gravar_Retorno(Nota) Then Exit Sub
            Dim Recusada As Action(Of View_Movimento_Resumo_NFSe) = Sub(R)
                                                                       R.Situacao = "E"
                                                                       R.Mensagem_Retorno = ex.Message
                                                                   End Sub
            ' The refusal is shown in the note even when its row is no longer stored.
            If Not Gravar_Nota(Nota, Recusada) Then Recusada(Nota)
            Throw
        End Try
        If Not Gravar_Retorno(Nota) Then Throw New InvalidOperationException(Sem_Autorizacao)
    End Sub
#End Region

End Class
