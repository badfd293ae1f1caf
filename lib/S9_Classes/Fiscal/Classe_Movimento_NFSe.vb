Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The NFS-e (service invoices) of the movements (table View_Movimento_Resumo_NFSe): the search of the notes of a
''' period and customer, the notes selected on the screen, the query of the city's answer to the RPS sent
''' (Servico_NFSe_Prefeitura; the number and verification code written once authorised) and the opening of an authorised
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

    ''' <summary>Searches the notes within the filters, newest first, and raises Busca_Concluida.</summary>
    Public Sub Atualiza_Lista_NFSe()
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
        Executa_Pesquisa(Consulta.OrderByDescending(Function(N) N.Sequencia), 1, True)
        RaiseEvent Busca_Concluida()
    End Sub

    ''' <summary>Asks the city the answer to the RPS of the selected notes; the failures go to Lista_Erros.</summary>
    Public Sub Retorno()
        Lista_Erros.Clear()
        Dim Notas = If(Lista_Selecionada.Count > 0, Lista_Selecionada.ToList(), If(Item_Selecionado Is Nothing, New List(Of View_Movimento_Resumo_NFSe), New List(Of View_Movimento_Resumo_NFSe) From {Item_Selecionado}))
        If Notas.Count = 0 Then Throw New InvalidOperationException("Selecione uma NFS-e.")
        Dim Filial = Ambiente.Filial_Atual.Instancia
        For Each Nota In Notas
            Mensagem = "Consultando o RPS " & Nota.Numero_RPS
            Try
                Dim Resposta = System.Xml.Linq.XDocument.Parse(New Servico_NFSe_Prefeitura().Consultar_Lote_RPS(Nota.Numero_RPS, If(Filial Is Nothing, "", CStr(Filial.CNPJ))))
                Dim InfNfse = Resposta.Descendants().FirstOrDefault(Function(E) E.Name.LocalName = "InfNfse")
                If InfNfse Is Nothing Then Throw New InvalidOperationException("A prefeitura ainda não autorizou o RPS.")
                Dim Valor = Function(Nome As String) If(InfNfse.Elements().FirstOrDefault(Function(E) E.Name.LocalName = Nome)?.Value, "")
                Gravar_Autorizacao(Nota, Valor("Numero"), Valor("CodigoVerificacao"))
            Catch ex As Exception
                Lista_Erros.Add("RPS " & Nota.Numero_RPS & ": " & ex.Message)
            End Try
        Next
        Mensagem = ""
    End Sub

    ''' <summary>Sends to the city the RPS of the selected notes not yet authorised; the failures go to Lista_Erros.</summary>
    Public Sub Enviar_NFSe_Selecionadas()
        Lista_Erros.Clear()
        Dim Filial = Ambiente.Filial_Atual.Instancia
        For Each Nota In If(Lista_Selecionada.Count > 0, Lista_Selecionada.ToList(), If(Item_Selecionado Is Nothing, New List(Of View_Movimento_Resumo_NFSe), New List(Of View_Movimento_Resumo_NFSe) From {Item_Selecionado}))
            Mensagem = "Enviando o RPS " & Nota.Numero_RPS
            Try
                If Nota.Situacao = "A" Then Throw New InvalidOperationException("A NFS-e já está autorizada.")
                Call New Servico_NFSe_Prefeitura().Enviar_Lote_RPS(Nota.Numero_RPS, If(Filial Is Nothing, "", CStr(Filial.CNPJ)))
            Catch ex As Exception
                Lista_Erros.Add("RPS " & Nota.Numero_RPS & ": " & ex.Message)
            End Try
        Next
        Mensagem = ""
    End Sub

    Private Sub Gravar_Autorizacao(Nota As View_Movimento_Resumo_NFSe, Numero As String, Codigo As String)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Ordem As Integer = Nota.Ordem
            Dim Gravada = Contexto.Set(Of View_Movimento_Resumo_NFSe)().FirstOrDefault(Function(N) N.Ordem = Ordem)
            If Gravada Is Nothing Then Exit Sub
            Gravada.Numero_NFSe = Numero
            Gravada.Codigo_Verificacao = Codigo
            Gravada.Situacao = "A"
            Contexto.SaveChanges()
        End Using
        Nota.Numero_NFSe = Numero
        Nota.Codigo_Verificacao = Codigo
        Nota.Situacao = "A"
    End Sub

    ''' <summary>Opens the authorised NFS-e of the movement at the city's portal (its Link).</summary>
    Public Sub Gerar_Danfe(Ordem_Movimento As Integer, Caminho As String)
        If Not Acha1(Function(N) N.Ordem_Movimento = Ordem_Movimento, Nothing, True) Then Throw New InvalidOperationException("A NFS-e do movimento não foi encontrada.")
        If String.IsNullOrEmpty(Linha.Numero_NFSe) Then Throw New InvalidOperationException("A NFS-e não foi autorizada.")
        If String.IsNullOrEmpty(Linha.Link) Then Throw New InvalidOperationException("A prefeitura não informou o endereço da NFS-e.")
        Process.Start(Linha.Link)
    End Sub

End Class
