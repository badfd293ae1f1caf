Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Threading.Tasks
Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Classes.Classe_Movimento_Documentos_Fiscais_Referenciados

''' <summary>
''' The NF-e and NFC-e of the movements (table View_Movimento_Resumo_NFe: one row per note, with its access key, its
''' situation, its protocols and its XML): the search of the notes of exits or of entries, the notes selected on the
''' screen, the sending to the SEFAZ (Servico_NFe_SEFAZ), the query of a note, the export of its XML files, and the
''' building of the note's XML (layout 4.00) and access key.
''' </summary>
Public Class Classe_Movimento_NFe
    Inherits S9Classe_Dados(Of View_Movimento_Resumo_NFe)

    Public Const Namespace_NFe As String = "http://www.portalfiscal.inf.br/nfe"

    Public Event Consulta_WebService_Concluida()
    Public Event Erro(Erro As Exception)
    Public Event Chama_Tela_Data_Saida()
    Public Event Terminou_Enviar()
    Public Event Exibir_Tela_Observacoes(Controlador_Movimento As Classe_Movimento)
    ''' <summary>The note of the movement was authorised: the screen prints its DANFE.</summary>
    Public Event Processar_Impressao_Danfe()

    Private ReadOnly _Tipo_Movimento As Tipo_Movimento
    Private ReadOnly _Identificacao_Documento As Identificacao_Documento
    Private _Controlador_Movimento As Classe_Movimento
    Private _Item_Selecionado As View_Movimento_Resumo_NFe
    Private _Mensagem As String = ""
    Private _Controlador_Filtro As Filtro_NFe
    Private _Controlador_Permissoes As Permissoes_NFe
    Private _RetconsSitNFe As Retorno_Consulta_Situacao
    Private _Controlador_Configuracao As Classe_Configuracoes

    Public Sub New()
        Me.New(Tipo_Movimento.Saida)
    End Sub

    ''' <summary>The notes of exits or of entries (the batch sending screen).</summary>
    Public Sub New(Tipo As Tipo_Movimento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Tipo_Movimento = Tipo
        _Identificacao_Documento = Identificacao_Documento.NFe
    End Sub

    ''' <summary>The note (NF-e or NFC-e) of the movement being edited on a movement screen.</summary>
    Public Sub New(Controlador_Movimento As Classe_Movimento, Identificacao_Documento As Identificacao_Documento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Controlador_Movimento = Controlador_Movimento
        _Identificacao_Documento = Identificacao_Documento
        _Tipo_Movimento = If(Controlador_Movimento IsNot Nothing AndAlso Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada, Tipo_Movimento.Entrada, Tipo_Movimento.Saida)
    End Sub

#Region "Propriedades"
    Public ReadOnly Property Tipo_Movimento As Tipo_Movimento
        Get
            Return _Tipo_Movimento
        End Get
    End Property

    Public ReadOnly Property Identificacao_Documento As Identificacao_Documento
        Get
            Return _Identificacao_Documento
        End Get
    End Property

    ''' <summary>"65" for the NFC-e, "55" otherwise.</summary>
    Public ReadOnly Property Modelo As String
        Get
            Return If(_Identificacao_Documento = Identificacao_Documento.NFCe, "65", "55")
        End Get
    End Property

    ''' <summary>The movement of the note (the movement screen's, or the one Encontra_Movimento_Selecionado read).</summary>
    Public Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Controlador_Movimento
        End Get
        Set(value As Classe_Movimento)
            _Controlador_Movimento = value
        End Set
    End Property

    ''' <summary>The note the screen works on (the grid's current row).</summary>
    Public Property Item_Selecionado As View_Movimento_Resumo_NFe
        Get
            Return _Item_Selecionado
        End Get
        Set(value As View_Movimento_Resumo_NFe)
            _Item_Selecionado = value
            Envia_Propriedade_Alterada("Item_Selecionado")
        End Set
    End Property

    ''' <summary>The notes selected in the grid: sending, DANFE and e-mail act on them.</summary>
    Public ReadOnly Property Lista_Selecionada As New List(Of View_Movimento_Resumo_NFe)

    ''' <summary>What is being done now, for the wait screens.</summary>
    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            _Mensagem = value
            Envia_Propriedade_Alterada("Mensagem")
        End Set
    End Property

    ''' <summary>The last sending or query of the movement's note failed.</summary>
    Public Property Nota_Enviada_Com_Erro As Boolean

    ''' <summary>The error just raised was already dealt with by the controller: the screen skips showing it once.</summary>
    Public Property Tratou_Erro_Exit_Sub As Boolean

    ''' <summary>The errors of the last sending, one line per note.</summary>
    Public ReadOnly Property Lista_Erros As New System.Collections.ObjectModel.ObservableCollection(Of String)

    ''' <summary>The date and time of exit the user gave for the notes being sent.</summary>
    Public ReadOnly Property Dados_Hora_Saida_NFe As New Hora_Saida_NFe

    ''' <summary>The last answer of the query of a note (Consultar_NFe_Selecionada).</summary>
    Public Property RetconsSitNFe As Retorno_Consulta_Situacao
        Get
            Return _RetconsSitNFe
        End Get
        Set(value As Retorno_Consulta_Situacao)
            _RetconsSitNFe = value
            Envia_Propriedade_Alterada("RetconsSitNFe")
        End Set
    End Property

    Public ReadOnly Property Controlador_Filtro As Filtro_NFe
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Filtro_NFe(Conexao)
            Return _Controlador_Filtro
        End Get
    End Property

    ''' <summary>
    ''' The settings of the batch sending screen, kept per branch and direction (NFE_ENVIAR_VARIAS_S or _E);
    ''' its settings panel writes them (Salvar_Configuracoes) or drops its changes (Cancela_Alteracoes).
    ''' </summary>
    Public ReadOnly Property Controlador_Configuracao As Classe_Configuracoes
        Get
            If _Controlador_Configuracao Is Nothing Then
                _Controlador_Configuracao = New Classe_Configuracoes(Conexao, Caminho_ArqID, If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem)),
                                                                     "NFE_ENVIAR_VARIAS_" & If(_Tipo_Movimento = Tipo_Movimento.Entrada, "E", "S"), "", False, True)
            End If
            Return _Controlador_Configuracao
        End Get
    End Property

    Public ReadOnly Property Controlador_Permissoes As Permissoes_NFe
        Get
            If _Controlador_Permissoes Is Nothing Then _Controlador_Permissoes = New Permissoes_NFe(CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
            Return _Controlador_Permissoes
        End Get
    End Property
#End Region

#Region "Tipos"
    ''' <summary>The filters of the search of notes.</summary>
    Public Class Filtro_NFe
        Inherits JaltaRio_Classe_Dados.BindableBase

        Public Sub New(Conexao As String)
            Detalhe_Cli_For = New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
        End Sub

        Public Property Data_Inicio As Date?
        Public Property Data_Fim As Date?
        Public Property Detalhe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For)
        ''' <summary>Only the notes not yet authorised (to send) when set.</summary>
        Public Property Somente_Pendentes As Boolean
    End Class

    ''' <summary>What the employee may do with the notes.</summary>
    Public Class Permissoes_NFe
        Inherits Permissoes

        Public Sub New(Ordem_Funcionario As Integer)
            MyBase.New("NFe", Ordem_Funcionario, "NFE_PODE_EMITIR", "NFE_PODE_EXPORTAR_XML_PROG_EXTERNO")
        End Sub

        Public ReadOnly Property NFE_PODE_EMITIR As Boolean
            Get
                Return Valor_Boolean("NFE_PODE_EMITIR")
            End Get
        End Property

        Public ReadOnly Property NFE_PODE_EXPORTAR_XML_PROG_EXTERNO As Boolean
            Get
                Return Valor_Boolean("NFE_PODE_EXPORTAR_XML_PROG_EXTERNO")
            End Get
        End Property
    End Class

    ''' <summary>The date and time of exit written in the notes (dhSaiEnt); Preenchido once the user answered.</summary>
    Public Class Hora_Saida_NFe
        Inherits JaltaRio_Classe_Dados.BindableBase

        Public Property Preenchido As Boolean
        Public Property Data_Saida_Sem_Hora As Date?
        Public Property Hora_Saida As String = ""

        ''' <summary>The date with the time (HH:mm) when both are given, else Nothing.</summary>
        Public Function Data_Hora() As Date?
            If Not Data_Saida_Sem_Hora.HasValue Then Return Nothing
            Dim Hora As TimeSpan
            If Not TimeSpan.TryParse(If(Hora_Saida, ""), Hora) Then Return Data_Saida_Sem_Hora.Value.Date
            Return Data_Saida_Sem_Hora.Value.Date.Add(Hora)
        End Function
    End Class

    ''' <summary>The answer of the query of a note: cStat (100 authorised, 101 cancelled, 110 denied ...) and xMotivo.</summary>
    Public Class Retorno_Consulta_Situacao
        Public Property cStat As Integer
        Public Property xMotivo As String = ""
        Public Property nProt As String = ""

        ''' <summary>Reads a retConsSitNFe answer.</summary>
        Public Shared Function Ler(XML As String) As Retorno_Consulta_Situacao
            Dim Documento = XDocument.Parse(XML)
            Dim Valor = Function(Nome As String) Documento.Descendants(XName.Get(Nome, Namespace_NFe)).Select(Function(E) E.Value).FirstOrDefault()
            Return New Retorno_Consulta_Situacao With {.cStat = CInt(Val(Valor("cStat"))), .xMotivo = If(Valor("xMotivo"), ""), .nProt = If(Valor("nProt"), "")}
        End Function

        ''' <summary>Reads the answer to a sending (retEnviNFe): the note's protocol (infProt) when there is one, else the answer itself.</summary>
        Public Shared Function Ler_Autorizacao(XML As String) As Retorno_Consulta_Situacao
            Dim Resposta = XDocument.Parse(XML)
            Dim Protocolo = Resposta.Descendants(XName.Get("infProt", Namespace_NFe)).FirstOrDefault()
            Dim Valor = Function(Nome As String) If(If(Protocolo, Resposta.Root).Descendants(XName.Get(Nome, Namespace_NFe)).Select(Function(E) E.Value).FirstOrDefault(), "")
            Return New Retorno_Consulta_Situacao With {.cStat = CInt(Val(Valor("cStat"))), .xMotivo = Valor("xMotivo"), .nProt = Valor("nProt")}
        End Function
    End Class
#End Region

#Region "Pesquisa"
    ''' <summary>
    ''' Searches the notes of the direction and model within the filters, newest first, after the movements of the
    ''' filters whose note is not generated yet (Movimentos_Sem_Nota).
    ''' </summary>
    Public Sub Executa_Pesquisa_NFe()
        Inicia_Lista_Nao_Editavel(Movimentos_Sem_Nota(), Sem_Notificacao:=True)
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True, Acrescentar:=True)
    End Sub

    ''' <summary>
    ''' The movements of the direction and of the current branch, within the filters (period by the movement's date,
    ''' customer), whose operation issues notes and that have no note of the model yet, newest first, each as a note to
    ''' generate (Ordem 0): the sending generates it.
    ''' </summary>
    Private Function Movimentos_Sem_Nota() As List(Of View_Movimento_Resumo_NFe)
        Dim Direcao As String = If(_Tipo_Movimento = Tipo_Movimento.Entrada, "E", "S")
        Dim Modelo_Nota As String = Modelo
        Dim Filial As Integer = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        Dim Com_Nota = Contexto_Lista.Set(Of View_Movimento_Resumo_NFe)().Where(Function(N) N.Modelo = Modelo_Nota).Select(Function(N) N.Ordem_Movimento)
        Dim Emitem_Nota = Contexto_Lista.Set(Of Operacoes)().Where(Function(O) O.Permite_Nota).Select(Function(O) O.Ordem)
        Dim Consulta = From M In Contexto_Lista.Set(Of Movimento)() Join P In Contexto_Lista.Set(Of View_Movimento_Pesquisa)() On P.Ordem_Movimento Equals M.Ordem
                       Where M.Entrada_Saida = Direcao AndAlso M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso Not M.Invalido AndAlso
                             Emitem_Nota.Contains(P.Ordem_Operacao) AndAlso Not Com_Nota.Contains(M.Ordem)
                       Select M, P.Nome
        Dim F = Controlador_Filtro
        If F.Data_Inicio.HasValue Then
            Dim Inicio As Date = F.Data_Inicio.Value.Date
            Consulta = Consulta.Where(Function(L) L.M.Data >= Inicio)
        End If
        If F.Data_Fim.HasValue Then
            Dim Fim As Date = F.Data_Fim.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(L) L.M.Data < Fim)
        End If
        Dim Cli_For As Integer = CInt(Val(If(F.Detalhe_Cli_For.Valor_Salvar, 0)))
        If Cli_For <> 0 Then Consulta = Consulta.Where(Function(L) L.M.Ordem_Cli_For = Cli_For)
        Return Consulta.OrderByDescending(Function(L) L.M.Sequencia).AsEnumerable().
            Select(Function(L) New View_Movimento_Resumo_NFe With {.Ordem_Movimento = L.M.Ordem, .Modelo = Modelo_Nota, .Sequencia = L.M.Sequencia, .Tipo_Movimento = Direcao,
                                                                 .Data_Emissao = L.M.Data, .Ordem_Cli_For = L.M.Ordem_Cli_For, .Nome_Cli_For = L.Nome,
                                                                 .Valor_Total = L.M.Preco_Final_Somado, .Ordem_Filial = Filial, .Situacao = ""}).ToList()
    End Function

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Direcao As String = If(_Tipo_Movimento = Tipo_Movimento.Entrada, "E", "S")
        Dim Modelo_Nota As String = Modelo
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Movimento_Resumo_NFe)().Where(Function(N) N.Tipo_Movimento = Direcao AndAlso N.Modelo = Modelo_Nota)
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
        Return Consulta.OrderByDescending(Function(N) N.Sequencia)
    End Function

    ''' <summary>Reads the note of the movement Ordem_Movimento (of the model of Identificacao) into Linha.</summary>
    Public Overloads Function Acha1(Ordem_Movimento As Integer, Identificacao As Identificacao_Documento) As Boolean
        Dim Modelo_Nota As String = If(Identificacao = Identificacao_Documento.NFCe, "65", "55")
        Return Acha1(Function(N) N.Ordem_Movimento = Ordem_Movimento AndAlso N.Modelo = Modelo_Nota, Nothing, True)
    End Function

    ''' <summary>Reads the movement of the selected note into Controlador_Movimento.</summary>
    Public Function Encontra_Movimento_Selecionado() As Task
        Return Task.Run(Sub()
                            If Item_Selecionado Is Nothing Then Throw New InvalidOperationException("Selecione uma NF-e.")
                            Controlador_Movimento = Ler_Movimento(Item_Selecionado)
                        End Sub)
    End Function

    ''' <summary>
    ''' Reads the movement of the selected authorised note and readies the cancellation of its NF-e, as the movement
    ''' screen does: the events of the movement's note (Controlador_NFe_Eventos), which the cancellation screen works on.
    ''' </summary>
    Public Async Function Preparar_Cancelamento() As Task(Of Classe_NFe_Eventos)
        If Item_Selecionado Is Nothing OrElse String.IsNullOrEmpty(Item_Selecionado.Protocolo_Autorizacao) Then
            Throw New InvalidOperationException("Selecione uma NF-e autorizada para cancelar.")
        End If
        Await Encontra_Movimento_Selecionado()
        Dim Eventos = Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos
        Eventos.Tipo_Evento = Tipo_Evento.Cancelamento
        Eventos.Controlador_Movimento = Controlador_Movimento
        Return Eventos
    End Function

    ''' <summary>The movement of a note (an entry's or an exit's), read with its items and operation.</summary>
    Private Function Ler_Movimento(Nota As View_Movimento_Resumo_NFe) As Classe_Movimento
        Dim Entrada As Boolean = If(String.IsNullOrEmpty(Nota.Tipo_Movimento), _Tipo_Movimento = Tipo_Movimento.Entrada, Nota.Tipo_Movimento = "E")
        Dim Controlador As Classe_Movimento = If(Entrada, CType(New Classe_Movimento_Entrada_Tela_Entrada(), Classe_Movimento), New Classe_Movimento_Saida_Tela_Saida())
        If Not Controlador.Acha1(Nota.Ordem_Movimento) Then Throw New InvalidOperationException("O movimento da NF-e não foi encontrado.")
        Return Controlador
    End Function
#End Region

#Region "SEFAZ"
    ''' <summary>
    ''' Sends the selected notes (or the current one) to the SEFAZ, each generated again from its movement first
    ''' (Gerar_NFe_Movimento); Somente_Exportar only marks them as exported to an external program ("X") with their XML
    ''' written. A failure is kept in the note (E) and in Lista_Erros, one per note; Terminou_Enviar is raised at the
    ''' end, both on the caller's (the screen's) thread.
    ''' </summary>
    Public Async Function Enviar_NFe_Selecionadas(Somente_Exportar As Boolean, Pasta_Exportacao As String) As Task
        ' The exit date is asked before the sending starts: its handler opens a window, which only the screen's thread can.
        If Not Dados_Hora_Saida_NFe.Preenchido AndAlso Not Somente_Exportar Then RaiseEvent Chama_Tela_Data_Saida()
        Dim Erros As New List(Of String)
        Await Task.Run(Sub()
                            Dim Notas = If(Lista_Selecionada.Count > 0, Lista_Selecionada.ToList(), If(Item_Selecionado Is Nothing, New List(Of View_Movimento_Resumo_NFe), New List(Of View_Movimento_Resumo_NFe) From {Item_Selecionado}))
                            For Each Nota In Notas
                                Mensagem = "Enviando NF-e de sequência " & Nota.Sequencia
                                Dim Gerada As View_Movimento_Resumo_NFe = Nota
                                Try
                                    If Nota.Situacao = "A" Then Throw New InvalidOperationException("A NF-e já está autorizada.")
                                    Controlador_Movimento = Ler_Movimento(Nota)
                                    Gerar_NFe_Movimento(_Identificacao_Documento)
                                    Gerada = Linha
                                    If Somente_Exportar Then
                                        If Not String.IsNullOrEmpty(Pasta_Exportacao) Then File.WriteAllText(Path.Combine(Pasta_Exportacao, Gerada.Chave_Acesso & "-nfe.xml"), Gerada.XML_NFe)
                                        Gravar_Situacao(Gerada, "X", "Exportada para envio por programa externo.")
                                    Else
                                        Enviar_Autorizacao(Gerada)
                                    End If
                                Catch ex As Exception
                                    Erros.Add("Sequência " & Nota.Sequencia & ": " & ex.Message)
                                    ' An authorised note refused is left as it was.
                                    If Gerada.Ordem <> 0 AndAlso Gerada.Situacao <> "A" Then Gravar_Situacao(Gerada, "E", ex.Message)
                                    RaiseEvent Erro(ex)
                                End Try
                                ' The grid's row shows what the sending wrote (situation, protocol, key, XML).
                                If Gerada IsNot Nota Then JaltaRio_Funcoes.Objetos.Transfere_Dados(Gerada, Nota)
                            Next
                        End Sub)
        For Each Erro_Nota In Erros
            Lista_Erros.Add(Erro_Nota)
        Next
        Mensagem = ""
        RaiseEvent Terminou_Enviar()
    End Function

    ''' <summary>Asks the SEFAZ the situation of the selected note; RetconsSitNFe holds the answer.</summary>
    Public Sub Consultar_NFe_Selecionada()
        Try
            If Item_Selecionado Is Nothing Then Throw New InvalidOperationException("Selecione uma NF-e.")
            Mensagem = "Consultando NF-e"
            RetconsSitNFe = Retorno_Consulta_Situacao.Ler(New Servico_NFe_SEFAZ().Consultar_Situacao(Item_Selecionado.Chave_Acesso, UF_Filial(), Producao_Filial()))
            Mensagem = RetconsSitNFe.cStat & " - " & RetconsSitNFe.xMotivo
            RaiseEvent Consulta_WebService_Concluida()
        Catch ex As Exception
            Mensagem = ex.Message
            RaiseEvent Erro(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the SEFAZ the answer to the sending of the movement's note (of the model of Identificacao): when it was
    ''' authorised (cStat 100) the protocol is written and Processar_Impressao_Danfe is raised; otherwise the note keeps
    ''' the SEFAZ's reason and Nota_Enviada_Com_Erro is set. Consulta_WebService_Concluida is raised once the answer is
    ''' kept (RetconsSitNFe), whatever it says.
    ''' </summary>
    Public Sub Consultar_Recibo_Autorizacao(Identificacao As Identificacao_Documento)
        Nota_Enviada_Com_Erro = False
        Try
            If _Controlador_Movimento Is Nothing OrElse Not Acha1(_Controlador_Movimento.Linha.Ordem, Identificacao) Then
                Throw New InvalidOperationException("A nota do movimento não foi encontrada.")
            End If
            Item_Selecionado = Linha
            Dim Resposta = Retorno_Consulta_Situacao.Ler(New Servico_NFe_SEFAZ().Consultar_Situacao(Linha.Chave_Acesso, UF_Filial(), Producao_Filial()))
            RetconsSitNFe = Resposta
            If Gravar_Autorizacao(Linha, Resposta) Then
                RaiseEvent Processar_Impressao_Danfe()
            Else
                Nota_Enviada_Com_Erro = True
            End If
            RaiseEvent Consulta_WebService_Concluida()
        Catch ex As Exception
            Nota_Enviada_Com_Erro = True
            Mensagem = ex.Message
            RaiseEvent Erro(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a note the SEFAZ did not authorise, with its error and XML, to the support of the program's maker
    ''' (Classe_Envio_Erros), to be looked at; the failure of the sending is thrown.
    ''' </summary>
    Public Function Enviar_Documento_Com_Erro_Por_Email(Nota As View_Movimento_Resumo_NFe) As Task
        Return Task.Run(Function() New Classe_Envio_Erros().Envia_Erros("NF-e " & Nota.Chave_Acesso & ", sequência " & Nota.Sequencia & ": " &
                                                                        Nota.Mensagem_Retorno & vbNewLine & Nota.XML_NFe, Nothing))
    End Function

    Private Sub Gravar_Situacao(Nota As View_Movimento_Resumo_NFe, Situacao As String, Mensagem_Retorno As String)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Ordem As Integer = Nota.Ordem
            Dim Gravada = Contexto.Set(Of View_Movimento_Resumo_NFe)().FirstOrDefault(Function(N) N.Ordem = Ordem)
            If Gravada Is Nothing Then Exit Sub
            Gravada.Situacao = Situacao
            Gravada.Mensagem_Retorno = Mensagem_Retorno
            Gravada.Protocolo_Autorizacao = Nota.Protocolo_Autorizacao
            Contexto.SaveChanges()
        End Using
        Nota.Situacao = Situacao
        Nota.Mensagem_Retorno = Mensagem_Retorno
    End Sub

    ''' <summary>
    ''' Sends the note to the SEFAZ for authorisation and writes its answer (Gravar_Autorizacao); a note not authorised
    ''' is thrown with its reason.
    ''' </summary>
    Private Sub Enviar_Autorizacao(Nota As View_Movimento_Resumo_NFe)
        If Not Gravar_Autorizacao(Nota, Retorno_Consulta_Situacao.Ler_Autorizacao(New Servico_NFe_SEFAZ().Autorizar(Nota.XML_NFe, UF_Filial(), Producao_Filial()))) Then
            Throw New InvalidOperationException(Nota.Mensagem_Retorno)
        End If
    End Sub

    ''' <summary>
    ''' Writes the SEFAZ's answer about a note: authorised (cStat 100) the note keeps its protocol (A) and the movement's
    ''' fiscal document is written; a note the answer says is cancelled (101, 151, 155) stays cancelled (C) with its
    ''' cancellation; any other answer is kept in the note (E) with its code and reason. True when authorised.
    ''' </summary>
    Private Function Gravar_Autorizacao(Nota As View_Movimento_Resumo_NFe, Resposta As Retorno_Consulta_Situacao) As Boolean
        If Resposta.cStat <> 100 Then
            Gravar_Situacao(Nota, If({101, 151, 155}.Contains(Resposta.cStat), "C", "E"), Resposta.cStat & " - " & Resposta.xMotivo)
            Return False
        End If
        Nota.Protocolo_Autorizacao = Resposta.nProt
        Gravar_Situacao(Nota, "A", Resposta.xMotivo)
        Gravar_Documento_Fiscal(Nota)
        Return True
    End Function

    ''' <summary>Writes the authorised note as the movement's fiscal document (Movimento_Documentos_Fiscais) of its model.</summary>
    Private Sub Gravar_Documento_Fiscal(Nota As View_Movimento_Resumo_NFe)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Ordem_Movimento As Integer = Nota.Ordem_Movimento, Modelo_Nota As String = Nota.Modelo, Chave As String = Nota.Chave_Acesso
            Dim Documentos = Contexto.Set(Of Movimento_Documentos_Fiscais)()
            Dim Documento = Documentos.FirstOrDefault(Function(D) D.Ordem_Movimento = Ordem_Movimento AndAlso D.Modelo = Modelo_Nota AndAlso D.Chave_Acesso = Chave)
            If Documento Is Nothing Then Documento = Documentos.Add(New Movimento_Documentos_Fiscais)
            Preencher_Documento_Fiscal(Nota, Documento)
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>Fills the movement's fiscal document with the note, issued here (P): model, series, number, access key, protocol and issue date.</summary>
    Public Shared Function Preencher_Documento_Fiscal(Nota As View_Movimento_Resumo_NFe, Documento As Movimento_Documentos_Fiscais) As Movimento_Documentos_Fiscais
        With Documento
            .Ordem_Movimento = Nota.Ordem_Movimento
            .Tipo_Documento = "P"
            .Modelo = Nota.Modelo
            .Serie = Nota.Serie
            .Numero = CStr(Nota.Numero)
            .Chave_Acesso = Nota.Chave_Acesso
            .Protocolo_Autorizacao = Nota.Protocolo_Autorizacao
            .Data_Emissao = Nota.Data_Emissao
        End With
        Return Documento
    End Function

    ''' <summary>The state (UF) of the current branch, "" when there is none.</summary>
    Friend Shared Function UF_Filial() As String
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Return If(Filial Is Nothing, "", CStr(Filial.UF))
    End Function

    ''' <summary>Whether the current branch issues its notes in production (tpAmb 1), else in homologation.</summary>
    Friend Shared Function Producao_Filial() As Boolean
        Return CBool(Ambiente.Filial_Atual.Instancia.NFe_Producao)
    End Function
#End Region

#Region "Nota do movimento"
    ''' <summary>
    ''' Reads the note of a movement (of the model of Identificacao; Ordem_Movimento 0: the movement of Controlador_Movimento)
    ''' as its XML file holds it. Nothing when the movement has no note; a note whose XML was not generated throws
    ''' Sem_XML_Para_Deserializar. A note not authorised comes with an empty protocol (protNFe.infProt Nothing).
    ''' </summary>
    Public Function Retorna_nfeProc(Ordem_Movimento As Integer, Identificacao As Identificacao_Documento) As nfeProc
        If Ordem_Movimento = 0 AndAlso _Controlador_Movimento IsNot Nothing AndAlso _Controlador_Movimento.Linha IsNot Nothing Then Ordem_Movimento = _Controlador_Movimento.Linha.Ordem
        If Not Acha1(Ordem_Movimento, Identificacao) Then Return Nothing
        If String.IsNullOrEmpty(Linha.XML_NFe) Then Throw New S9_Excecao.Excecoes.NFe.Sem_XML_Para_Deserializar()
        Dim Nota As nfeProc
        Using Leitor As New StringReader(Linha.XML_NFe)
            Nota = nfeProc.Ler(Leitor)
        End Using
        If Nota.protNFe Is Nothing Then Nota.protNFe = New nfeProc.TprotNFe
        If Nota.protNFe.infProt Is Nothing AndAlso Not String.IsNullOrEmpty(Linha.Protocolo_Autorizacao) Then
            Nota.protNFe.infProt = New nfeProc.TinfProt With {.nProt = Linha.Protocolo_Autorizacao}
        End If
        Return Nota
    End Function

    ''' <summary>
    ''' Generates the note of the movement of Controlador_Movimento (model of Identificacao): the row of the note is
    ''' created with the next number of the branch and model the first time, and its XML is built again from the
    ''' movement, its customer and items and the branch (issuer, issuing type, environment). An authorised note is
    ''' not generated again.
    ''' </summary>
    Public Sub Gerar_NFe_Movimento(Identificacao As Identificacao_Documento)
        Dim Movimento = _Controlador_Movimento
        If Movimento Is Nothing OrElse Movimento.Linha Is Nothing OrElse Movimento.Linha_Nova OrElse Movimento.Linha.Ordem = 0 Then
            Throw New InvalidOperationException("Grave a movimentação antes de emitir a nota.")
        End If
        Dim Filial = Ambiente.Filial_Atual.Instancia
        If Filial Is Nothing Then Throw New InvalidOperationException("A filial atual não foi definida.")
        Dim Itens = Movimento.Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados).ToList()
        If Itens.Count = 0 Then Throw New InvalidOperationException("A movimentação não tem itens.")
        ' The nature of the operation (natOp) is the operation's name; the movement's Natureza_Movimento is the kind of
        ' addressee (F, J, E), which the movement screens compare with Tipo_Destino_Movimento.
        Dim Natureza As String = Nothing
        If Movimento.Controlador_Operacoes IsNot Nothing AndAlso Movimento.Controlador_Operacoes.Linha IsNot Nothing Then Natureza = Movimento.Controlador_Operacoes.Linha.Nome
        If String.IsNullOrEmpty(Natureza) Then Throw New InvalidOperationException("Informe a natureza da operação.")

        Dim Modelo_Nota As String = If(Identificacao = Identificacao_Documento.NFCe, "65", "55")
        Dim Ordem_Movimento As Integer = Movimento.Linha.Ordem
        Dim Ordem_Filial As Integer = Movimento.Linha.Ordem_Filial
        Dim Ordem_Cli_For As Integer = Movimento.Linha.Ordem_Cli_For
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Notas = Contexto.Set(Of View_Movimento_Resumo_NFe)()
            Dim Nota = Notas.FirstOrDefault(Function(N) N.Ordem_Movimento = Ordem_Movimento AndAlso N.Modelo = Modelo_Nota)
            If Nota IsNot Nothing AndAlso Not String.IsNullOrEmpty(Nota.Protocolo_Autorizacao) Then Throw New InvalidOperationException("A nota já foi autorizada.")
            If Nota Is Nothing Then
                Dim Ultimo As Integer? = Notas.Where(Function(N) N.Ordem_Filial = Ordem_Filial AndAlso N.Modelo = Modelo_Nota).Max(Function(N) CType(N.Numero, Integer?))
                Nota = New View_Movimento_Resumo_NFe With {.Ordem_Movimento = Ordem_Movimento, .Modelo = Modelo_Nota, .Serie = "1",
                                                           .Numero = If(Ultimo, 0) + 1, .Ordem_Filial = Ordem_Filial}
                Notas.Add(Nota)
            End If
            Dim Destinatario As Cli_For = Contexto.Set(Of Cli_For)().FirstOrDefault(Function(C) C.Ordem = Ordem_Cli_For)
            Dim Entrada As Boolean = Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada
            Dim Dados = Dados_Fiscais_Itens(Contexto, Itens, Entrada, Movimento.Controlador_Operacoes.Linha.Ordem, If(Destinatario Is Nothing, UF_Filial(), Destinatario.Estado))
            Dim CFOP As String = Itens.Select(Function(I) If(String.IsNullOrEmpty(I.Codigo_CFOP_Prod_NF), I.CFOP_NF, I.Codigo_CFOP_Prod_NF)).FirstOrDefault(Function(C) Not String.IsNullOrEmpty(C))
            If String.IsNullOrEmpty(CFOP) Then Throw New InvalidOperationException("Informe o CFOP dos itens da movimentação.")
            ' A complementary note (finality 2) refers to the note of the movement it complements.
            Dim Finalidade As String = If({"2", "3", "4"}.Contains(Movimento.Linha.Finalidade), Movimento.Linha.Finalidade, "1")
            Dim Ordem_Referenciado As Integer = Movimento.Linha.Ordem_Movimento_Referenciado.GetValueOrDefault()
            Dim Chave_Referenciada As String = If(Ordem_Referenciado = 0, "", Notas.Where(Function(N) N.Ordem_Movimento = Ordem_Referenciado AndAlso N.Modelo = "55" AndAlso N.Chave_Acesso <> "").
                                                                               Select(Function(N) N.Chave_Acesso).FirstOrDefault())
            If Finalidade = Classe_Movimento_NFe_Complementar.Finalidade_Complementar AndAlso String.IsNullOrEmpty(Chave_Referenciada) Then
                Throw New InvalidOperationException("A NF-e da nota de origem da nota complementar não foi encontrada.")
            End If
            Dim Emitente As Filiais = CType(Filial, Filiais)
            Dim Ordens_Cidades = {Emitente.Ordem_Cidade, If(Destinatario Is Nothing, 0, Destinatario.Ordem_Cidade)}
            Dim Municipios = Contexto.Set(Of Cidades)().Where(Function(C) Ordens_Cidades.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem, Function(C) C.Cod_Ibge)
            Dim Municipio = Function(Ordem As Integer) If(Municipios.ContainsKey(Ordem), Municipios(Ordem), "")
            Dim Dados_Da_Nota As New Dados_Nota With {
                .Emitente = Emitente, .Municipio_Emitente = Municipio(Emitente.Ordem_Cidade), .Municipio_Destinatario = Municipio(Ordens_Cidades(1)),
                .Saida = If(Modelo_Nota = "65", Nothing, Dados_Hora_Saida_NFe.Data_Hora()), .Contingencia = Classe_NFe_Contingencia.Contingencia_Atual(Identificacao),
                .Pagamentos = Pagamentos_Movimento(Contexto, Ordem_Movimento), .Movimento = Movimento.Linha,
                .Referenciados = Documentos_Referenciados(Contexto, Ordem_Movimento)}
            With Nota
                .Sequencia = Movimento.Linha.Sequencia
                .Tipo_Movimento = If(Entrada, "E", "S")
                .Data_Emissao = Date.Now
                .Ordem_Cli_For = Ordem_Cli_For
                .Nome_Cli_For = If(Destinatario Is Nothing, "", Destinatario.Nome)
                Dim XML = Montar_XML_NFe(Nota, UF_Filial(), CStr(Filial.CNPJ), CStr(Filial.Nome), CStr(Filial.IE), Destinatario, Itens, Natureza, CFOP,
                                         Classe_NFe_Contingencia.Tipo_Emissao(Dados_Da_Nota.Contingencia), New Random().Next(1, 99999999), Producao_Filial(),
                                         Function(I) If(Dados.ContainsKey(I), Dados(I), Nothing), Finalidade, Chave_Referenciada, Dados_Da_Nota)
                .XML_NFe = Assinar_XML(XML, Certificado_Filial(Ordem_Filial)).ToString(SaveOptions.DisableFormatting)
                .Situacao = ""
                .Mensagem_Retorno = ""
            End With
            Contexto.SaveChanges()
        End Using
        Acha1(Ordem_Movimento, Identificacao)
    End Sub

    ''' <summary>
    ''' The NCM and unit of each item's product and the operation of its tax class (of entries or exits, the item's own
    ''' class of entry first) for the movement's operation and the recipient's state (Nothing when the class has none).
    ''' An item whose CFOP codes are blank is given, as the CFOP of its note (CFOP_NF), the code of the CFOP it keeps by its
    ''' key (Ordem_CFOP_Prod_NF, else Ordem_CFOP_Serv_NF), as the saves keep it.
    ''' </summary>
    Friend Shared Function Dados_Fiscais_Itens(Contexto As S9DbContext, Itens As List(Of View_Movimento_Prod_Serv), Entrada As Boolean,
                                                Ordem_Operacao As Integer, UF As String) As Dictionary(Of View_Movimento_Prod_Serv, Dados_Fiscais_Item)
        Dim Ordens = Itens.Select(Function(I) I.Ordem_Prod_Serv.GetValueOrDefault()).Distinct().ToList()
        Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).ToList()
        Dim Ordens_NCM = Produtos.Select(Function(P) P.Ordem_NCM).Distinct().ToList()
        Dim Ordens_Unidade = Produtos.Select(Function(P) P.Ordem_Unidade_Venda).Distinct().ToList()
        Dim NCMs = Contexto.Set(Of NCM)().AsNoTracking().Where(Function(C) Ordens_NCM.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem, Function(C) C.Codigo)
        Dim Unidades = Contexto.Set(Of Unidades_Venda)().AsNoTracking().Where(Function(U) Ordens_Unidade.Contains(U.Ordem)).ToDictionary(Function(U) U.Ordem, Function(U) U.Codigo)
        Dim Classes = Contexto.Set(Of View_Classe_Imposto_Operacao)().AsNoTracking().Where(Function(O) O.Ordem_Operacao = Ordem_Operacao).ToList()
        Dim Ordens_CFOP = Itens.SelectMany(Function(I) {I.Ordem_CFOP_Prod_NF, I.Ordem_CFOP_Serv_NF}).Where(Function(O) O <> 0).Distinct().ToList()
        Dim CFOPs = Contexto.Set(Of CFOP)().AsNoTracking().Where(Function(C) Ordens_CFOP.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem, Function(C) C.Codigo)
        Dim Estado As String = If(UF, "").Trim().ToUpperInvariant()
        Dim Dados As New Dictionary(Of View_Movimento_Prod_Serv, Dados_Fiscais_Item)
        For Each Item In Itens
            If String.IsNullOrEmpty(Item.Codigo_CFOP_Prod_NF) AndAlso String.IsNullOrEmpty(Item.CFOP_NF) Then
                Item.CFOP_NF = If(CFOPs.ContainsKey(Item.Ordem_CFOP_Prod_NF), CFOPs(Item.Ordem_CFOP_Prod_NF), If(CFOPs.ContainsKey(Item.Ordem_CFOP_Serv_NF), CFOPs(Item.Ordem_CFOP_Serv_NF), Nothing))
            End If
            Dim Produto = Produtos.FirstOrDefault(Function(P) P.Ordem = Item.Ordem_Prod_Serv.GetValueOrDefault())
            If Produto Is Nothing Then Continue For
            Dim Ordem_Classe As Integer = If(Entrada, If(Item.Ordem_Classe_Imposto_Entrada <> 0, Item.Ordem_Classe_Imposto_Entrada, Produto.Ordem_Classe_Imposto_Entrada), Produto.Ordem_Classe_Imposto_Saida)
            Dados(Item) = New Dados_Fiscais_Item With {
                .NCM = If(NCMs.ContainsKey(Produto.Ordem_NCM), JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(NCMs(Produto.Ordem_NCM)), ""),
                .Unidade = If(Unidades.ContainsKey(Produto.Ordem_Unidade_Venda), Unidades(Produto.Ordem_Unidade_Venda), ""),
                .Classe_Imposto = Classes.FirstOrDefault(Function(O) O.Ordem_Classe_Imposto = Ordem_Classe AndAlso Classe_Classe_Imposto_Operacao.Lista_Estados(O.Estados).Contains(Estado))}
        Next
        Return Dados
    End Function

    ''' <summary>
    ''' The documents the movement references (typed on its referenced-documents screen), in their order, each with the
    ''' issuer of a paper or producer's note (its Cli_For, else Nothing).
    ''' </summary>
    Friend Shared Function Documentos_Referenciados(Contexto As S9DbContext, Ordem_Movimento As Integer) As List(Of KeyValuePair(Of View_Movimento_Documentos_Fiscais_Referenciados_V103, Cli_For))
        Dim Documentos = Contexto.Set(Of View_Movimento_Documentos_Fiscais_Referenciados_V103)().AsNoTracking().Where(Function(D) D.Ordem_Movimento = Ordem_Movimento).OrderBy(Function(D) D.Ordem).ToList()
        Dim Ordens = Documentos.Select(Function(D) D.Ordem_Fornecedor).Distinct().ToList()
        Dim Emitentes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
        Return Documentos.Select(Function(D) New KeyValuePair(Of View_Movimento_Documentos_Fiscais_Referenciados_V103, Cli_For)(D, Emitentes.FirstOrDefault(Function(C) C.Ordem = D.Ordem_Fornecedor))).ToList()
    End Function

    ''' <summary>
    ''' The payments of the movement's settlement (Financeiro_Formas_Recebimento_Pagamento_v2 and its accounts) by their
    ''' form of the note (tPag: 01 money, 02 cheque, 03 credit card, 04 debit card, 05 store credit, 15 bank slip, 16
    ''' bank deposit), summed per form.
    ''' </summary>
    Friend Shared Function Pagamentos_Movimento(Contexto As S9DbContext, Ordem_Movimento As Integer) As List(Of KeyValuePair(Of String, Decimal))
        Dim Pagamentos As New List(Of KeyValuePair(Of String, Decimal))
        Dim Adicionar = Sub(Forma As String, Valor As Decimal) Pagamentos.Add(New KeyValuePair(Of String, Decimal)(Forma, Valor))
        For Each Recebimento In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().AsNoTracking().Where(Function(R) R.Ordem_Movimento = Ordem_Movimento).ToList()
            Adicionar("01", Recebimento.Dinheiro_Valor)
            Adicionar("05", Recebimento.Credito_Valor + Recebimento.Conta_Caderno_Valor + Recebimento.Vale_Valor)
            Adicionar("16", Recebimento.Conta_Bancaria_Valor)
            Dim Registro As Integer = Recebimento.Ordem
            For Each Conta In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)().AsNoTracking().Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento = Registro).ToList()
                Select Case CType(CInt(Val(Conta.Tipo)), Tipos_Conta)
                    Case Tipos_Conta.Cheque, Tipos_Conta.Cheque_Prazo, Tipos_Conta.Cheque_Pre, Tipos_Conta.Cheque_A_Vista : Adicionar("02", Conta.Valor)
                    Case Tipos_Conta.Cart_o_de_Cr_dito, Tipos_Conta.Cartoes, Tipos_Conta.Cart_o_de_Conv_nio : Adicionar("03", Conta.Valor)
                    Case Tipos_Conta.Cart_o_de_D_bito : Adicionar("04", Conta.Valor)
                    Case Tipos_Conta.Boleto : Adicionar("15", Conta.Valor)
                    Case Tipos_Conta.Caixa : Adicionar("01", Conta.Valor)
                    Case Else : Adicionar("05", Conta.Valor)
                End Select
            Next
        Next
        Return Pagamentos.Where(Function(P) P.Value > 0).GroupBy(Function(P) P.Key).Select(Function(G) New KeyValuePair(Of String, Decimal)(G.Key, G.Sum(Function(P) P.Value))).ToList()
    End Function

    ''' <summary>
    ''' The branch's digital certificate (Filiais_Certificados) as installed, with its private key, for the user of this
    ''' computer; says which is missing when the branch has none, or when none of its certificates is installed.
    ''' </summary>
    Friend Shared Function Certificado_Filial(Ordem_Filial As Integer) As X509Certificate2
        Dim Certificados As List(Of Filiais_Certificados)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Certificados = Contexto.Set(Of Filiais_Certificados)().AsNoTracking().Where(Function(C) C.Ordem_Filial = Ordem_Filial).ToList()
        End Using
        If Certificados.Count = 0 Then Throw New InvalidOperationException("A filial não tem certificado digital configurado (Parâmetros da Filial, Certificados); a nota não pode ser assinada.")
        Dim Repositorio As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Try
            Repositorio.Open(OpenFlags.ReadOnly)
            For Each Certificado In Certificados.OrderByDescending(Function(C) C.Validade)
                Dim Achados = Repositorio.Certificates.Find(X509FindType.FindByThumbprint, Certificado.Impressao_Digital, False)
                If Achados.Count > 0 AndAlso Achados(0).HasPrivateKey Then Return Achados(0)
            Next
        Finally
            Repositorio.Close()
        End Try
        Throw New InvalidOperationException("O certificado digital da filial (" & Certificados.First().Nome & ") não está instalado neste computador; a nota não pode ser assinada.")
    End Function

    ''' <summary>
    ''' Signs the note's infNFe, or the element named Elemento (an event's infEvento, a voiding's infInut), with the
    ''' certificate (enveloped XML signature, canonical XML, RSA-SHA1 with the SHA-1 digest the NF-e layout asks); the
    ''' Signature is added to the element's parent after it.
    ''' </summary>
    Public Shared Function Assinar_XML(Nota As XDocument, Certificado As X509Certificate2, Optional Elemento As String = "infNFe") As XDocument
        Dim Documento As New Xml.XmlDocument With {.PreserveWhitespace = True}
        Using Leitor = Nota.CreateReader()
            Documento.Load(Leitor)
        End Using
        Dim Inf = DirectCast(Documento.GetElementsByTagName(Elemento, Namespace_NFe)(0), Xml.XmlElement)
        Dim Assinatura As New SignedXml(Documento) With {.SigningKey = Certificado.GetRSAPrivateKey()}
        Assinatura.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA1Url
        Dim Referencia As New Reference("#" & Inf.GetAttribute("Id")) With {.DigestMethod = SignedXml.XmlDsigSHA1Url}
        Referencia.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        Referencia.AddTransform(New XmlDsigC14NTransform())
        Assinatura.AddReference(Referencia)
        Assinatura.KeyInfo = New KeyInfo()
        Assinatura.KeyInfo.AddClause(New KeyInfoX509Data(Certificado))
        Assinatura.ComputeSignature()
        Inf.ParentNode.AppendChild(Documento.ImportNode(Assinatura.GetXml(), True))
        Return XDocument.Parse(Documento.OuterXml)
    End Function

    ''' <summary>Signs the element Elemento of the XML (Assinar_XML) with the current branch's certificate; the signed XML as text.</summary>
    Public Shared Function Assinar_Filial(XML As XDocument, Elemento As String) As String
        Return Assinar_XML(XML, Certificado_Filial(CInt(Ambiente.Filial_Atual.Instancia.Ordem)), Elemento).ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>
    ''' Generates the note of the movement and sends it to the SEFAZ for authorisation. Authorised (cStat 100 in the
    ''' protocol) the note keeps its protocol and Processar_Impressao_Danfe is raised; otherwise the reason is kept in
    ''' the note and in Lista_Erros, Nota_Enviada_Com_Erro is set and Erro is raised. True
    ''' when authorised.
    ''' </summary>
    Public Async Function Enviar_NFe_Movimento(Identificacao As Identificacao_Documento) As Task(Of Boolean)
        Lista_Erros.Clear()
        Nota_Enviada_Com_Erro = False
        If Identificacao <> Identificacao_Documento.NFCe AndAlso Not Dados_Hora_Saida_NFe.Preenchido Then RaiseEvent Chama_Tela_Data_Saida()
        Dim Erro As Exception = Await Task.Run(Function() As Exception
                                                    Try
                                                        Mensagem = "Gerando a nota"
                                                        Gerar_NFe_Movimento(Identificacao)
                                                        Mensagem = "Enviando a nota"
                                                        Enviar_Autorizacao(Linha)
                                                        Return Nothing
                                                    Catch ex As Exception
                                                        ' Only the movement's own note takes the error: Linha may still hold the note sent before.
                                                        If Linha IsNot Nothing AndAlso Linha.Ordem <> 0 AndAlso Linha.Ordem_Movimento = _Controlador_Movimento?.Linha?.Ordem Then Gravar_Situacao(Linha, "E", ex.Message)
                                                        Return ex
                                                    End Try
                                                End Function)
        Mensagem = ""
        ' The movement's documents now hold the note sent (once authorised).
        If _Controlador_Movimento IsNot Nothing AndAlso _Controlador_Movimento.Linha IsNot Nothing Then _Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(_Controlador_Movimento.Linha.Ordem)
        If Erro IsNot Nothing Then
            Nota_Enviada_Com_Erro = True
            Lista_Erros.Add(Erro.Message)
            RaiseEvent Erro(Erro)
            Return False
        End If
        RaiseEvent Processar_Impressao_Danfe()
        Return True
    End Function
#End Region

#Region "XML"
    ''' <summary>
    ''' Writes the XML of the note of the movement (Controlador_Movimento) or of the selected note into the folder of the
    ''' NF-e files chosen by the user: Suporte the note as sent, Distribuicao the note with its protocol,
    ''' Distribuicao_Cancelamento the cancellation event, XML_Distribuicao_Carta_Correcao the last correction letter
    ''' registered. Returns the file written.
    ''' </summary>
    Public Function Exporta_XML(Tipo As Tipo_XML, Optional Pasta As String = Nothing) As String
        Dim Nota As View_Movimento_Resumo_NFe = Item_Selecionado
        If Nota Is Nothing AndAlso _Controlador_Movimento IsNot Nothing AndAlso Acha1(_Controlador_Movimento.Linha.Ordem, _Identificacao_Documento) Then Nota = Linha
        If Nota Is Nothing Then Throw New InvalidOperationException("A nota do movimento não foi encontrada.")

        Dim Conteudo As String
        Dim Sufixo As String
        Select Case Tipo
            Case Tipo_XML.Distribuicao_Cancelamento, Tipo_XML.XML_Distribuicao_Cancelamento
                If Nota.Situacao <> "C" OrElse String.IsNullOrEmpty(Nota.XML_Cancelamento) Then Throw New InvalidOperationException("A nota não está cancelada.")
                Conteudo = Nota.XML_Cancelamento
                Sufixo = "-procEventoNFe.xml"
            Case Tipo_XML.XML_Distribuicao_Carta_Correcao
                Dim Chave = Nota.Chave_Acesso, Correcao As Integer = Tipo_Evento.Correcao
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    Conteudo = Contexto.Set(Of NFe_Eventos)().Where(Function(E) E.Chave_NFe = Chave AndAlso E.Tipo_Evento = Correcao AndAlso E.Protocolo_Evento <> "").
                        OrderByDescending(Function(E) E.Ordem).Select(Function(E) E.XML).FirstOrDefault()
                End Using
                If String.IsNullOrEmpty(Conteudo) Then Throw New InvalidOperationException("A nota não tem carta de correção registrada.")
                Sufixo = "-procEventoNFe-CCe.xml"
            Case Tipo_XML.Distribuicao, Tipo_XML.XML_Distribuicao
                If String.IsNullOrEmpty(Nota.Protocolo_Autorizacao) Then Throw New InvalidOperationException("A nota não foi autorizada.")
                Conteudo = Montar_nfeProc(Nota)
                Sufixo = "-procNFe.xml"
            Case Else
                Conteudo = Nota.XML_NFe
                Sufixo = "-nfe.xml"
        End Select
        If String.IsNullOrEmpty(Conteudo) Then Throw New S9_Excecao.Excecoes.NFe.Sem_XML_Para_Deserializar()

        If String.IsNullOrEmpty(Pasta) Then Pasta = Escolher_Pasta("Pasta onde gravar o XML")
        If Pasta = "" Then Return ""
        Dim Arquivo As String = Path.Combine(Pasta, Nota.Chave_Acesso & Sufixo)
        File.WriteAllText(Arquivo, Conteudo, Text.Encoding.UTF8)
        Return Arquivo
    End Function

    ''' <summary>The folder the user chooses to write XML files in; "" when he gives up.</summary>
    Public Shared Function Escolher_Pasta(Descricao As String) As String
        Using Dialogo As New System.Windows.Forms.FolderBrowserDialog With {.Description = Descricao}
            Return If(Dialogo.ShowDialog() = System.Windows.Forms.DialogResult.OK, Dialogo.SelectedPath, "")
        End Using
    End Function

    ''' <summary>
    ''' The authorised note as distributed (nfeProc): the note with its protocol (protNFe: environment, key, protocol
    ''' number, digest of its signature, cStat 100 and reason) when the protocol is stored; the note's XML as it is when
    ''' it has no protocol or already holds one.
    ''' </summary>
    Public Shared Function Montar_nfeProc(Nota As View_Movimento_Resumo_NFe) As String
        If String.IsNullOrEmpty(Nota.XML_NFe) OrElse String.IsNullOrEmpty(Nota.Protocolo_Autorizacao) Then Return Nota.XML_NFe
        Dim N As XNamespace = Namespace_NFe
        Dim XML = XDocument.Parse(Nota.XML_NFe)
        If XML.Root.Name <> N + "NFe" Then Return Nota.XML_NFe
        Dim Valor = Function(Nome As String) If(XML.Descendants().FirstOrDefault(Function(E) E.Name.LocalName = Nome)?.Value, "")
        Dim Protocolo As New XElement(N + "infProt",
            New XElement(N + "tpAmb", Valor("tpAmb")),
            New XElement(N + "chNFe", Nota.Chave_Acesso),
            New XElement(N + "nProt", Nota.Protocolo_Autorizacao))
        If Valor("DigestValue") <> "" Then Protocolo.Add(New XElement(N + "digVal", Valor("DigestValue")))
        Protocolo.Add(New XElement(N + "cStat", "100"), New XElement(N + "xMotivo", If(String.IsNullOrEmpty(Nota.Mensagem_Retorno), "Autorizado o uso da NF-e", Nota.Mensagem_Retorno)))
        Return New XDocument(New XDeclaration("1.0", "UTF-8", Nothing),
                             New XElement(N + "nfeProc", New XAttribute("versao", "4.00"), XML.Root,
                                          New XElement(N + "protNFe", New XAttribute("versao", "4.00"), Protocolo))).ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>The IBGE code of a state ("SP" 35), used in the access key and the cUF of the note.</summary>
    Public Shared Function Codigo_UF(UF As String) As Integer
        Select Case If(UF, "").Trim().ToUpperInvariant()
            Case "RO" : Return 11
            Case "AC" : Return 12
            Case "AM" : Return 13
            Case "RR" : Return 14
            Case "PA" : Return 15
            Case "AP" : Return 16
            Case "TO" : Return 17
            Case "MA" : Return 21
            Case "PI" : Return 22
            Case "CE" : Return 23
            Case "RN" : Return 24
            Case "PB" : Return 25
            Case "PE" : Return 26
            Case "AL" : Return 27
            Case "SE" : Return 28
            Case "BA" : Return 29
            Case "MG" : Return 31
            Case "ES" : Return 32
            Case "RJ" : Return 33
            Case "SP" : Return 35
            Case "PR" : Return 41
            Case "SC" : Return 42
            Case "RS" : Return 43
            Case "MS" : Return 50
            Case "MT" : Return 51
            Case "GO" : Return 52
            Case "DF" : Return 53
        End Select
        Throw New ArgumentException("Estado inválido: '" & UF & "'.")
    End Function

    ''' <summary>The check digit of the first 43 digits of an access key (modulo 11, weights 2 to 9 from the right).</summary>
    Public Shared Function Digito_Verificador_Chave(Chave_43 As String) As Integer
        Dim Soma As Integer = 0
        Dim Peso As Integer = 2
        For I = Chave_43.Length - 1 To 0 Step -1
            Soma += CInt(Char.GetNumericValue(Chave_43(I))) * Peso
            Peso = If(Peso = 9, 2, Peso + 1)
        Next
        Dim Resto As Integer = Soma Mod 11
        Return If(Resto < 2, 0, 11 - Resto)
    End Function

    ''' <summary>
    ''' The 44-digit access key: cUF, year and month of issue, CNPJ of the issuer, model, series, number, issuing type,
    ''' numeric code and check digit.
    ''' </summary>
    Public Shared Function Gerar_Chave_Acesso(UF As String, Emissao As Date, CNPJ As String, Modelo As String, Serie As Integer,
                                              Numero As Integer, Tipo_Emissao As NFe_Tipo_Emissao, Codigo_Numerico As Integer) As String
        Dim Digitos As String = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(CNPJ)
        If Digitos.Length <> 14 Then Throw New ArgumentException("O CNPJ do emitente deve ter 14 dígitos.")
        Dim Chave As String = Codigo_UF(UF).ToString("00") & Emissao.ToString("yyMM") & Digitos & CInt(Val(Modelo)).ToString("00") &
                              Serie.ToString("000") & Numero.ToString("000000000") & CInt(Tipo_Emissao).ToString() & Codigo_Numerico.ToString("00000000")
        Return Chave & Digito_Verificador_Chave(Chave).ToString()
    End Function

    ''' <summary>
    ''' What an item of the note takes from its product and tax class beyond the movement's item: the NCM, the unit and
    ''' the operation of the product's tax class that applies (its CSTs when the item has none, the rates of IPI, PIS
    ''' and COFINS, the reduced base and the substitution's MVA and rate); Nothing when the class has none.
    ''' </summary>
    Public Class Dados_Fiscais_Item
        Public Property NCM As String = ""
        Public Property Unidade As String = ""
        Public Property Classe_Imposto As View_Classe_Imposto_Operacao
    End Class

    ''' <summary>
    ''' What the note takes beyond its items: the issuer's branch (address, phone, tax regime CRT, NFC-e token and its
    ''' identifier), the IBGE codes of the issuer's and the recipient's cities, the date and time of exit, the
    ''' contingency in force, the payments (form of the note, tPag, and value), the movement, whose discount on the total
    ''' falls on the items (Descontos_Itens), and the documents it references with their issuers (Documentos_Referenciados).
    ''' </summary>
    Public Class Dados_Nota
        Public Property Emitente As New Filiais
        Public Property Municipio_Emitente As String = ""
        Public Property Municipio_Destinatario As String = ""
        Public Property Saida As Date?
        Public Property Contingencia As NFe_Contingencia
        Public Property Pagamentos As New List(Of KeyValuePair(Of String, Decimal))
        Public Property Movimento As New Movimento
        Public Property Referenciados As New List(Of KeyValuePair(Of View_Movimento_Documentos_Fiscais_Referenciados_V103, Cli_For))
    End Class

    ''' <summary>The taxes of the items summed into the note's totals (ICMSTot).</summary>
    Private Class Totais_Impostos
        Public Base_ICMS, ICMS, Base_ST, ST, IPI, PIS, COFINS As Decimal
    End Class

    ''' <summary>
    ''' Builds the XML of a note (layout 4.00, not signed): ide with the access key (written into Nota.Chave_Acesso),
    ''' the exit's date, the destination (inside the state, interstate, abroad), the issuer's city, the program's
    ''' version, the contingency's start and reason, its finality, the final consumer (the NFC-e's, a recipient who is no
    ''' taxpayer) and the notes it refers to (NFref: a note's key, the documents of Dados); the issuer with its address, IE (digits)
    ''' and tax regime; the recipient (CPF or CNPJ) with its address and its ICMS standing (Fisica_Juridica_Tipo; a
    ''' taxpayer's IE, kept as its RG); one det per item (its own CFOP, else CFOP; value = quantity x unit price, its
    ''' freight, discount and accessory expenses; NCM, required, and unit of Dados_Itens; the tax groups of the item's
    ''' CSTs, else of its tax class); the ICMSTot totals; the payments (none, 90, for an adjustment or a return) and, for
    ''' the NFC-e, its QR code (infNFeSupl) from the branch's CSC token. Dados gives the issuer's branch and the rest
    ''' (Dados_Nota); an item without NCM is refused, naming it.
    ''' </summary>
    Public Shared Function Montar_XML_NFe(Nota As View_Movimento_Resumo_NFe, UF_Emitente As String, CNPJ_Emitente As String, Nome_Emitente As String,
                                          IE_Emitente As String, Destinatario As Cli_For, Itens As IEnumerable(Of View_Movimento_Prod_Serv),
                                          Natureza_Operacao As String, CFOP As String, Tipo_Emissao As NFe_Tipo_Emissao, Codigo_Numerico As Integer,
                                          Producao As Boolean, Optional Dados_Itens As Func(Of View_Movimento_Prod_Serv, Dados_Fiscais_Item) = Nothing,
                                          Optional Finalidade As String = "1", Optional Chave_Referenciada As String = "",
                                          Optional Dados As Dados_Nota = Nothing) As XDocument
        Dim N As XNamespace = Namespace_NFe
        Dim Cultura = CultureInfo.InvariantCulture
        Dim Valor2 = Function(V As Decimal) Math.Round(V, 2, MidpointRounding.AwayFromZero).ToString("0.00", Cultura)
        Dim Emissao As Date = If(Nota.Data_Emissao, Date.Now)
        Dim Chave As String = Gerar_Chave_Acesso(UF_Emitente, Emissao, CNPJ_Emitente, Nota.Modelo, CInt(Val(Nota.Serie)), Nota.Numero, Tipo_Emissao, Codigo_Numerico)
        Nota.Chave_Acesso = Chave
        Dim NFCe As Boolean = Nota.Modelo = "65"
        If Dados Is Nothing Then Dados = New Dados_Nota
        Dim Descontos = Classe_Movimento_Descontos_Sobre_Itens.Descontos_Itens(Dados.Movimento, Itens.ToList())
        Dim Digitos = Function(Texto As String) JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(Texto, ""))
        Dim Data_Hora = Function(Data As Date) Data.ToString("yyyy-MM-ddTHH:mm:sszzz", Cultura)

        Dim Detalhes As New List(Of XElement)
        Dim Totais As New Totais_Impostos
        Dim Total_Produtos As Decimal = 0, Total_Desconto As Decimal = 0, Total_Frete As Decimal = 0, Total_Outro As Decimal = 0, Numero_Item As Integer = 0
        For Each Item In Itens
            Numero_Item += 1
            Dim Dados_Item As Dados_Fiscais_Item = If(Dados_Itens Is Nothing, Nothing, Dados_Itens(Item))
            If Dados_Item Is Nothing OrElse String.IsNullOrEmpty(Dados_Item.NCM) Then
                Throw New InvalidOperationException("O item " & Item.Codigo & " - " & Item.Nome & " não tem NCM: informe o NCM do produto.")
            End If
            Dim Unidade As String = If(String.IsNullOrEmpty(Dados_Item.Unidade), "UN", Dados_Item.Unidade)
            Dim Valor_Produto As Decimal = Math.Round(Item.Quantidade * Item.Preco_Unitario, 2, MidpointRounding.AwayFromZero)
            Dim Desconto As Decimal = Descontos(Item)
            Dim CFOP_Item As String = If(String.IsNullOrEmpty(Item.Codigo_CFOP_Prod_NF), Item.CFOP_NF, Item.Codigo_CFOP_Prod_NF)
            Total_Produtos += Valor_Produto
            Total_Desconto += Desconto
            Total_Frete += Item.Frete_Valor
            Total_Outro += Item.Despesa_Acessoria
            Dim Produto As New XElement(N + "prod",
                New XElement(N + "cProd", Item.Codigo),
                New XElement(N + "cEAN", "SEM GTIN"),
                New XElement(N + "xProd", Item.Nome),
                New XElement(N + "NCM", Dados_Item.NCM))
            Produto.Add(New XElement(N + "CFOP", If(String.IsNullOrEmpty(CFOP_Item), CFOP, CFOP_Item)),
                New XElement(N + "uCom", Unidade),
                New XElement(N + "qCom", Item.Quantidade.ToString("0.0000", Cultura)),
                New XElement(N + "vUnCom", Item.Preco_Unitario.ToString("0.00########", Cultura)),
                New XElement(N + "vProd", Valor2(Valor_Produto)),
                New XElement(N + "cEANTrib", "SEM GTIN"),
                New XElement(N + "uTrib", Unidade),
                New XElement(N + "qTrib", Item.Quantidade.ToString("0.0000", Cultura)),
                New XElement(N + "vUnTrib", Item.Preco_Unitario.ToString("0.00########", Cultura)))
            If Item.Frete_Valor > 0 Then Produto.Add(New XElement(N + "vFrete", Valor2(Item.Frete_Valor)))
            If Desconto > 0 Then Produto.Add(New XElement(N + "vDesc", Valor2(Desconto)))
            If Item.Despesa_Acessoria > 0 Then Produto.Add(New XElement(N + "vOutro", Valor2(Item.Despesa_Acessoria)))
            Produto.Add(New XElement(N + "indTot", "1"))
            Dim Det As New XElement(N + "det", New XAttribute("nItem", Numero_Item), Produto)
            Dim Imposto = Montar_Impostos_Item(N, Item, Dados_Item.Classe_Imposto, Valor_Produto - Desconto, Not NFCe, Totais)
            If Imposto.HasElements Then Det.Add(Imposto)
            Detalhes.Add(Det)
        Next
        If Numero_Item = 0 Then Throw New InvalidOperationException("A nota não tem itens.")
        Dim Filial = Dados.Emitente
        Dim UF_Destino As String = If(Destinatario?.Estado, "").Trim().ToUpperInvariant()
        Dim Destino As String = If(NFCe OrElse UF_Destino = "" OrElse UF_Destino = UF_Emitente.Trim().ToUpperInvariant(), "1", If(UF_Destino = "EX", "3", "2"))
        ' The recipient's ICMS standing: 1 a taxpayer with its IE, 2 a taxpayer exempt of registration, 9 not a taxpayer
        ' (always so in the NFC-e), who is a final consumer (indFinal 1), as is the NFC-e's buyer.
        Dim Empresa As Boolean = Not NFCe AndAlso Destinatario IsNot Nothing AndAlso Destinatario.Fisica_Juridica = "J"
        Dim IE_Dest As String = Digitos(Destinatario?.RG)
        Dim Indicador As String = If(Empresa AndAlso Destinatario.Fisica_Juridica_Tipo = "C" AndAlso IE_Dest <> "", "1", If(Empresa AndAlso Destinatario.Fisica_Juridica_Tipo = "I", "2", "9"))
        Dim Consumidor_Final As Boolean = NFCe OrElse (Destinatario IsNot Nothing AndAlso Indicador = "9")

        Dim Ide As New XElement(N + "ide",
            New XElement(N + "cUF", Codigo_UF(UF_Emitente)),
            New XElement(N + "cNF", Codigo_Numerico.ToString("00000000")),
            New XElement(N + "natOp", Natureza_Operacao),
            New XElement(N + "mod", Nota.Modelo),
            New XElement(N + "serie", CInt(Val(Nota.Serie))),
            New XElement(N + "nNF", Nota.Numero),
            New XElement(N + "dhEmi", Data_Hora(Emissao)),
            If(NFCe OrElse Not Dados.Saida.HasValue, Nothing, New XElement(N + "dhSaiEnt", Data_Hora(Dados.Saida.Value))),
            New XElement(N + "tpNF", If(Nota.Tipo_Movimento = "E", "0", "1")),
            New XElement(N + "idDest", Destino),
            New XElement(N + "cMunFG", Dados.Municipio_Emitente),
            If(String.IsNullOrEmpty(Chave_Referenciada), Nothing, New XElement(N + "NFref", New XElement(N + "refNFe", Chave_Referenciada))),
            New XElement(N + "tpImp", If(NFCe, "4", "1")),
            New XElement(N + "tpEmis", CInt(Tipo_Emissao)),
            New XElement(N + "cDV", Chave.Substring(43)),
            New XElement(N + "tpAmb", If(Producao, "1", "2")),
            New XElement(N + "finNFe", If(String.IsNullOrEmpty(Finalidade), "1", Finalidade)),
            New XElement(N + "indFinal", If(Consumidor_Final, "1", "0")),
            New XElement(N + "indPres", "1"),
            New XElement(N + "procEmi", "0"),
            New XElement(N + "verProc", Ambiente.Sistema.Programa_Iniciado().Version.ToString()))
        If Tipo_Emissao <> NFe_Tipo_Emissao.Normal AndAlso Dados.Contingencia IsNot Nothing Then
            Ide.Add(New XElement(N + "dhCont", Data_Hora(Dados.Contingencia.Data)), New XElement(N + "xJust", Dados.Contingencia.Justificativa))
        End If
        ' The documents typed as referenced, a key once: an NF-e or NFC-e (refNFe) or a CT-e (refCTe) by its key; a paper note
        ' (refNF) or a producer's (refNFP) by its issuer's state, CNPJ (a producer's CPF and IE), month of issue, model, series
        ' and number; a coupon (refECF) by its model, printer and counter (COO); each after the NFref before it, before tpImp.
        Dim Chaves_Referenciadas As New List(Of String) From {Chave_Referenciada}
        For Each Referenciado In Dados.Referenciados
            Dim Referencia = Referenciado.Key, Emitente_Ref = If(Referenciado.Value, New Cli_For)
            Dim Chave_Documento As String = If(Referencia.Chave_Acesso, "").Trim()
            Dim Ref As XElement
            Select Case Referencia.Tipo_Nota
                Case Tipo_NFe, Tipo_CTe
                    If Chaves_Referenciadas.Contains(Chave_Documento) Then Continue For
                    Chaves_Referenciadas.Add(Chave_Documento)
                    Ref = New XElement(N + If(Referencia.Tipo_Nota = Tipo_CTe, "refCTe", "refNFe"), Chave_Documento)
                Case Tipo_ECF
                    Ref = New XElement(N + "refECF", New XElement(N + "mod", Referencia.Modelo), New XElement(N + "nECF", Referencia.Ordem_ECF), New XElement(N + "nCOO", Referencia.Sequencial_ECF))
                Case Else
                    Dim Produtor As Boolean = Referencia.Tipo_Nota = Tipo_NF_Produtor
                    Dim CNPJ_Ref As String = Digitos(Emitente_Ref.CNPJ)
                    Ref = New XElement(N + If(Produtor, "refNFP", "refNF"), New XElement(N + "cUF", Codigo_UF(Emitente_Ref.Estado)),
                                       New XElement(N + "AAMM", Referencia.Data_Emissao.GetValueOrDefault().ToString("yyMM", Cultura)),
                                       If(Produtor AndAlso CNPJ_Ref = "", New XElement(N + "CPF", Digitos(Emitente_Ref.CPF)), New XElement(N + "CNPJ", CNPJ_Ref)),
                                       If(Produtor, New XElement(N + "IE", If(Digitos(Emitente_Ref.RG) = "", "ISENTO", Digitos(Emitente_Ref.RG))), Nothing),
                                       New XElement(N + "mod", CInt(Val(Referencia.Modelo)).ToString("00")), New XElement(N + "serie", CInt(Val(Referencia.Serie))),
                                       New XElement(N + "nNF", Referencia.Numero_Documento))
            End Select
            Ide.Element(N + "tpImp").AddBeforeSelf(New XElement(N + "NFref", Ref))
        Next

        ' enderEmit / enderDest: street, number, complement, district, city (IBGE code and name), state, postcode, country, phone.
        Dim Endereco = Function(Nome As String, Rua As String, Numero As String, Complemento As String, Bairro As String, Municipio As String,
                                Cidade As String, UF As String, CEP As String, Fone As String) _
            New XElement(N + Nome, New XElement(N + "xLgr", Rua), New XElement(N + "nro", If(String.IsNullOrWhiteSpace(Numero), "S/N", Numero)),
                         If(String.IsNullOrWhiteSpace(Complemento), Nothing, New XElement(N + "xCpl", Complemento)), New XElement(N + "xBairro", Bairro),
                         New XElement(N + "cMun", Municipio), New XElement(N + "xMun", Cidade), New XElement(N + "UF", UF), If(Digitos(CEP) = "", Nothing, New XElement(N + "CEP", Digitos(CEP))),
                         New XElement(N + "cPais", "1058"), New XElement(N + "xPais", "BRASIL"), If(Digitos(Fone) = "", Nothing, New XElement(N + "fone", Digitos(Fone))))
        Dim Emitente As New XElement(N + "emit",
            New XElement(N + "CNPJ", Digitos(CNPJ_Emitente)),
            New XElement(N + "xNome", Nome_Emitente),
            Endereco("enderEmit", Filial.Endereco, Filial.Numero, "", Filial.Bairro, Dados.Municipio_Emitente, Filial.Cidade, UF_Emitente, Filial.CEP, Filial.Telefone),
            New XElement(N + "IE", Digitos(IE_Emitente)),
            New XElement(N + "CRT", Filial.CRT))

        Dim Infnfe As New XElement(N + "infNFe", New XAttribute("Id", "NFe" & Chave), New XAttribute("versao", "4.00"), Ide, Emitente)
        If Destinatario IsNot Nothing Then
            Dim CNPJ_Dest As String = Digitos(Destinatario.CNPJ)
            Dim CPF_Dest As String = Digitos(Destinatario.CPF)
            Dim Dest As New XElement(N + "dest")
            If CNPJ_Dest <> "" Then Dest.Add(New XElement(N + "CNPJ", CNPJ_Dest)) Else If CPF_Dest <> "" Then Dest.Add(New XElement(N + "CPF", CPF_Dest))
            Dest.Add(New XElement(N + "xNome", Nota.Nome_Cli_For))
            If Not NFCe OrElse Not String.IsNullOrWhiteSpace(Destinatario.Endereco) Then
                Dest.Add(Endereco("enderDest", Destinatario.Endereco, Destinatario.Numero, Destinatario.Complemento, Destinatario.Bairro, Dados.Municipio_Destinatario,
                                  Destinatario.Cidade, UF_Destino, Destinatario.CEP, Destinatario.Fone_1))
            End If
            Dest.Add(New XElement(N + "indIEDest", Indicador), If(Indicador = "1", New XElement(N + "IE", IE_Dest), Nothing))
            Infnfe.Add(Dest)
        End If
        Infnfe.Add(Detalhes)

        Dim Total_Nota As Decimal = Total_Produtos - Total_Desconto + Totais.ST + Totais.IPI + Total_Frete + Total_Outro
        Nota.Valor_Total = Total_Nota
        Infnfe.Add(New XElement(N + "total", New XElement(N + "ICMSTot",
            New XElement(N + "vBC", Valor2(Totais.Base_ICMS)), New XElement(N + "vICMS", Valor2(Totais.ICMS)), New XElement(N + "vICMSDeson", "0.00"),
            New XElement(N + "vFCP", "0.00"), New XElement(N + "vBCST", Valor2(Totais.Base_ST)), New XElement(N + "vST", Valor2(Totais.ST)),
            New XElement(N + "vFCPST", "0.00"), New XElement(N + "vFCPSTRet", "0.00"),
            New XElement(N + "vProd", Valor2(Total_Produtos)), New XElement(N + "vFrete", Valor2(Total_Frete)), New XElement(N + "vSeg", "0.00"),
            New XElement(N + "vDesc", Valor2(Total_Desconto)), New XElement(N + "vII", "0.00"), New XElement(N + "vIPI", Valor2(Totais.IPI)),
            New XElement(N + "vIPIDevol", "0.00"), New XElement(N + "vPIS", Valor2(Totais.PIS)), New XElement(N + "vCOFINS", Valor2(Totais.COFINS)),
            New XElement(N + "vOutro", Valor2(Total_Outro)), New XElement(N + "vNF", Valor2(Total_Nota)))))
        Infnfe.Add(New XElement(N + "transp", New XElement(N + "modFrete", "9")))
        Dim Pagamentos = Dados.Pagamentos
        If {"3", "4"}.Contains(Finalidade) OrElse Pagamentos.Count = 0 Then Pagamentos = New List(Of KeyValuePair(Of String, Decimal)) From {New KeyValuePair(Of String, Decimal)("90", 0D)}
        Infnfe.Add(New XElement(N + "pag", Pagamentos.Select(Function(P) New XElement(N + "detPag", New XElement(N + "tPag", P.Key), New XElement(N + "vPag", Valor2(P.Value))))))

        Dim Documento As New XElement(N + "NFe", Infnfe)
        If NFCe Then
            ' The QR code of the NFC-e issued online (version 2): key|2|environment|token id|SHA-1 of those with the CSC.
            Dim Parametros As String = Chave & "|2|" & If(Producao, "1", "2") & "|" & CInt(Val(Filial.NFCe_Id_Token))
            Dim Hash = Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(Parametros & Filial.NFCe_Token))
            Documento.Add(New XElement(N + "infNFeSupl",
                New XElement(N + "qrCode", Classe_NFe_WebServices.Endereco("65", "QRCode") & "?p=" & Parametros & "|" & BitConverter.ToString(Hash).Replace("-", "")),
                New XElement(N + "urlChave", Classe_NFe_WebServices.Endereco("65", "Consulta_Chave_Acesso"))))
        End If
        Return New XDocument(New XDeclaration("1.0", "UTF-8", Nothing), Documento)
    End Function

    ''' <summary>
    ''' The imposto group of an item: ICMS of its CST/CSOSN (the item's, else its tax class's) with the item's origin,
    ''' base, rate and value (deferral of CST 51, Simples credit of CSOSN 101/201/900; the substitution of CST 10, 30,
    ''' 70, 90 and CSOSN 201 to 203, 900 on the value, its freight and accessory expenses plus IPI raised by the class's
    ''' MVA, at the class's rate, less the own ICMS), IPI when the item has its CST (model 55 only), PIS and COFINS of their CST at the class's rates; a
    ''' tax with no CST is left out. The values are added to Totais.
    ''' </summary>
    Private Shared Function Montar_Impostos_Item(N As XNamespace, Item As View_Movimento_Prod_Serv, Classe As View_Classe_Imposto_Operacao,
                                                 Valor As Decimal, Com_IPI As Boolean, Totais As Totais_Impostos) As XElement
        Dim Cultura = CultureInfo.InvariantCulture
        Dim Arredondar = Function(V As Decimal) Math.Round(V, 2, MidpointRounding.AwayFromZero)
        Dim Texto2 = Function(V As Decimal) Arredondar(V).ToString("0.00", Cultura)
        Dim Texto4 = Function(V As Decimal) V.ToString("0.00##", Cultura)
        Dim Ou_Classe = Function(Do_Item As String, Da_Classe As String) If(String.IsNullOrWhiteSpace(Do_Item), If(Da_Classe, "").Trim(), Do_Item.Trim())
        Dim Imposto As New XElement(N + "imposto")

        ' IPI first: its value joins the substitution's base.
        Dim IPI As XElement = Nothing, Valor_IPI As Decimal = 0
        Dim CST_IPI As String = If(Item.IPI_CST, "").Trim()
        If Com_IPI AndAlso CST_IPI <> "" Then
            If {"00", "49", "50", "99"}.Contains(CST_IPI) Then
                Dim Percentual As Decimal = If(Classe Is Nothing, 0D, Classe.IPI_Percentual)
                Valor_IPI = Arredondar(Valor * Percentual / 100D)
                IPI = New XElement(N + "IPI", New XElement(N + "cEnq", "999"), New XElement(N + "IPITrib", New XElement(N + "CST", CST_IPI),
                          New XElement(N + "vBC", Texto2(Valor)), New XElement(N + "pIPI", Texto4(Percentual)), New XElement(N + "vIPI", Texto2(Valor_IPI))))
            Else
                IPI = New XElement(N + "IPI", New XElement(N + "cEnq", "999"), New XElement(N + "IPINT", New XElement(N + "CST", CST_IPI)))
            End If
            Totais.IPI += Valor_IPI
        End If

        Dim CST As String = Ou_Classe(Item.ICMS_CST_CSOSN, If(Classe Is Nothing, "", Classe.ICMS_CST_CSOSN))
        If CST <> "" Then
            Dim Simples As Boolean = CST.Length = 3
            Dim Grupo As New XElement(N + ("ICMS" & If(Simples, "SN", "") & CST), New XElement(N + "orig", Item.Origem_Mercadoria), New XElement(N + If(Simples, "CSOSN", "CST"), CST))
            Dim Proprio As Boolean = {"00", "10", "20", "51", "70", "90", "900"}.Contains(CST)
            If Proprio Then
                Grupo.Add(New XElement(N + "modBC", "3"))
                If {"20", "70"}.Contains(CST) Then Grupo.Add(New XElement(N + "pRedBC", Texto4(If(Classe Is Nothing, 0D, Classe.ICMS_Norm_Percentual_Base_Reduzida))))
                Grupo.Add(New XElement(N + "vBC", Texto2(Item.ICMS_Normal_Base)), New XElement(N + "pICMS", Texto4(Item.ICMS_Normal_Percentual)))
                If CST = "51" Then
                    Grupo.Add(New XElement(N + "vICMSOp", Texto2(Item.ICMS_Diferido_Valor_Operacao)), New XElement(N + "pDif", Texto4(Item.ICMS_Diferido_Percentual)),
                              New XElement(N + "vICMSDif", Texto2(Item.ICMS_Diferido_Valor_Diferimento)))
                End If
                Grupo.Add(New XElement(N + "vICMS", Texto2(Item.ICMS_Normal_Valor)))
                Totais.Base_ICMS += Item.ICMS_Normal_Base
                Totais.ICMS += Item.ICMS_Normal_Valor
            End If
            If {"10", "30", "70", "90", "201", "202", "203", "900"}.Contains(CST) AndAlso Classe IsNot Nothing AndAlso Classe.ICMS_Calcula_Subst Then
                ' The freight and accessory expenses shared into the item join the base, as they do the ICMS's.
                Dim Base_ST As Decimal = Arredondar((Valor + Item.Frete_Valor + Item.Despesa_Acessoria + Valor_IPI) * (1D + Classe.ICMS_Subst_Percentual_MVA / 100D))
                Dim Valor_ST As Decimal = Math.Max(0D, Arredondar(Base_ST * Classe.ICMS_Subst_Percentual_ICMS / 100D) - If(Proprio, Item.ICMS_Normal_Valor, 0D))
                Grupo.Add(New XElement(N + "modBCST", "4"), New XElement(N + "pMVAST", Texto4(Classe.ICMS_Subst_Percentual_MVA)), New XElement(N + "vBCST", Texto2(Base_ST)),
                          New XElement(N + "pICMSST", Texto4(Classe.ICMS_Subst_Percentual_ICMS)), New XElement(N + "vICMSST", Texto2(Valor_ST)))
                Totais.Base_ST += Base_ST
                Totais.ST += Valor_ST
            End If
            If {"101", "201", "900"}.Contains(CST) Then
                Dim Credito As Decimal = If(Item.ICMS_Simples_Base = 0, 0D, Math.Round(Item.ICMS_Simples_Valor * 100D / Item.ICMS_Simples_Base, 4))
                Grupo.Add(New XElement(N + "pCredSN", Texto4(Credito)), New XElement(N + "vCredICMSSN", Texto2(Item.ICMS_Simples_Valor)))
            End If
            ' The situations that share a group of the layout are written in it.
            Select Case CST
                Case "41", "50" : Grupo.Name = N + "ICMS40"
                Case "103", "300", "400" : Grupo.Name = N + "ICMSSN102"
                Case "203" : Grupo.Name = N + "ICMSSN202"
            End Select
            Imposto.Add(New XElement(N + "ICMS", Grupo))
        End If
        If IPI IsNot Nothing Then Imposto.Add(IPI)

        Dim CST_PIS_COFINS As String = Ou_Classe(Item.PIS_COFINS_CST, If(Classe Is Nothing, "", Classe.PIS_COFINS_CST))
        If CST_PIS_COFINS <> "" Then
            For Each Tributo In {"PIS", "COFINS"}
                Dim Percentual As Decimal = If(Classe Is Nothing, 0D, If(Tributo = "PIS", Classe.PIS_Percentual_Norm, Classe.COFINS_Percentual_Norm))
                Dim Grupo As XElement
                If {"04", "05", "06", "07", "08", "09"}.Contains(CST_PIS_COFINS) Then
                    Grupo = New XElement(N + (Tributo & "NT"), New XElement(N + "CST", CST_PIS_COFINS))
                Else
                    Dim Valor_Tributo As Decimal = Arredondar(Valor * Percentual / 100D)
                    Grupo = New XElement(N + (Tributo & If({"01", "02"}.Contains(CST_PIS_COFINS), "Aliq", "Outr")), New XElement(N + "CST", CST_PIS_COFINS),
                                         New XElement(N + "vBC", Texto2(Valor)), New XElement(N + ("p" & Tributo), Texto4(Percentual)), New XElement(N + ("v" & Tributo), Texto2(Valor_Tributo)))
                    If Tributo = "PIS" Then Totais.PIS += Valor_Tributo Else Totais.COFINS += Valor_Tributo
                End If
                Imposto.Add(New XElement(N + Tributo, Grupo))
            Next
        End If
        Return Imposto
    End Function
#End Region

End Class
