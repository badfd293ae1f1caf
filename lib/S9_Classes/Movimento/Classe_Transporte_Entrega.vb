Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados

''' <summary>
''' The delivery plan of an own-fleet freight: the sales to be delivered by the freight
''' (Movimento_Entrega.Ordem_Frete, not delivered yet) and its vehicles (View_Transporte_Proprio of
''' the freight that are not out on a trip). The user puts the sales in the vehicles
''' (View_Movimento_Entrega.Ordem_Transporte); Gravar writes the plan and, when asked, dispatches
''' the vehicles. Atualiza_Controlador_NFe reads the NF-e of the sales of the vehicles (issuing the
''' missing ones when asked) into Controlador_NFe.
''' </summary>
Public Class Classe_Transporte_Entrega
    Inherits S9Classe_Dados(Of View_Transporte_Proprio)

    ''' <summary>The freight was read (Acha1_Tela_Entrega).</summary>
    Public Event Pesquisas_Concluidas(sender As Object, e As Pesquisa_ConcluidaEventArgs)
    ''' <summary>The freight chosen changed.</summary>
    Public Event Detalhe_Entrega_ChaveChanged()
    ''' <summary>The NF-e of the vehicles' sales were read into Controlador_NFe (ex: the error, or Nothing).</summary>
    Public Event Atualiza_NFe_Concluido(Veiculos_Selecionados As IEnumerable(Of View_Transporte_Proprio), ex As Exception)
    ''' <summary>The plan was written (and the vehicles dispatched when Despachou).</summary>
    Public Event Gravacao_Ou_Despacho_Concluido(ex As Exception, Despachou As Boolean)

    Private WithEvents _Detalhe_Entrega As New S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Frete)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Private ReadOnly _Controlador_Entrega As New Saidas_Entrega
    Private ReadOnly _Controlador_NFe As New Classe_Movimento_NFe(Tipo_Movimento.Saida)
    Private _Lista_Veiculos_Disponiveis As New ObservableCollection(Of View_Transporte_Proprio)
    Private _Ordem_Frete As Integer

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The freight (own transport) whose plan is shown.</summary>
    Public ReadOnly Property Detalhe_Entrega As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Frete)
        Get
            Return _Detalhe_Entrega
        End Get
    End Property

    ''' <summary>The sales of the freight not put in a vehicle, with the plan's filters.</summary>
    Public ReadOnly Property Controlador_Entrega As Saidas_Entrega
        Get
            Return _Controlador_Entrega
        End Get
    End Property

    ''' <summary>The NF-e of the sales of the vehicles last read (Lista_Selecionada).</summary>
    Public ReadOnly Property Controlador_NFe As Classe_Movimento_NFe
        Get
            Return _Controlador_NFe
        End Get
    End Property

    ''' <summary>The vehicles of the freight that are not out on a trip, each with the sales put in it.</summary>
    Public ReadOnly Property Lista_Veiculos_Disponiveis As ObservableCollection(Of View_Transporte_Proprio)
        Get
            Return _Lista_Veiculos_Disponiveis
        End Get
    End Property

    Private Sub _Detalhe_Entrega_Valor_SalvarChanged() Handles _Detalhe_Entrega.Valor_SalvarChanged
        RaiseEvent Detalhe_Entrega_ChaveChanged()
    End Sub

#Region "Leitura"
    ''' <summary>Reads the plan of the freight Valor_Localizar (its Ordem); Pesquisas_Concluidas tells the end.</summary>
    Public Sub Acha1_Tela_Entrega(Valor_Localizar As Object)
        Dim Erro As Exception = Nothing
        Try
            _Ordem_Frete = CInt(Val(If(Valor_Localizar, 0)))
            _Detalhe_Entrega.Desabilita_Buscas = True
            _Detalhe_Entrega.Valor_Salvar = If(_Ordem_Frete = 0, Nothing, CObj(_Ordem_Frete))
            _Detalhe_Entrega.Desabilita_Buscas = False
            If _Ordem_Frete <> 0 Then
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    Dim Frete = Contexto.Set(Of Frete)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = _Ordem_Frete)
                    If Frete IsNot Nothing Then
                        _Detalhe_Entrega.Valor_Chave = Frete.Codigo
                        _Detalhe_Entrega.Valor_Detalhe = Frete.Nome
                    End If
                End Using
            End If
            Carregar_Plano()
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Pesquisas_Concluidas(Me, New Pesquisa_ConcluidaEventArgs(_Lista_Veiculos_Disponiveis.Count, _Lista_Veiculos_Disponiveis, Erro))
    End Sub

    ''' <summary>Reads the vehicles again after a writing, keeping the freight.</summary>
    Public Sub Atualiza_Veiculos_Disponiveis()
        Dim Erro As Exception = Nothing
        Try
            Carregar_Plano()
        Catch ex As Exception
            Erro = ex
        End Try
        ' The screen takes its spinner off when told the plan was read (Pesquisas_Concluidas).
        RaiseEvent Pesquisas_Concluidas(Me, New Pesquisa_ConcluidaEventArgs(_Lista_Veiculos_Disponiveis.Count, _Lista_Veiculos_Disponiveis, Erro))
    End Sub

    ''' <summary>
    ''' The sales of the freight not delivered (a stored plan row when there is one, else a new row
    ''' made from the sale) and the vehicles not out on a trip, each with its sales.
    ''' </summary>
    Private Sub Carregar_Plano()
        Contexto_Lista = Nothing
        Dim Ordem_Frete = _Ordem_Frete
        Dim Saidas As New List(Of View_Movimento_Entrega)
        Dim Veiculos As New List(Of View_Transporte_Proprio)
        If Ordem_Frete <> 0 Then
            Dim Contexto = Contexto_Lista
            Dim Despachado = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Transporte.Despachado))
            Dim Dados = (From E In Contexto.Set(Of Movimento_Entrega)().AsNoTracking()
                         Where E.Ordem_Frete = Ordem_Frete
                         Join M In Contexto.Set(Of Movimento)().AsNoTracking() On E.Ordem_Movimento Equals M.Ordem
                         Select E, M.Sequencia, M.Ordem_Cli_For).ToList()
            Dim Ordens_Movimento = Dados.Select(Function(D) D.E.Ordem_Movimento).Distinct().ToList()
            Dim Planos = Contexto.Set(Of View_Movimento_Entrega)().Where(Function(P) Ordens_Movimento.Contains(P.Ordem_Movimento)).ToList()
            Dim Ordens_Cli_For = Dados.Select(Function(D) D.Ordem_Cli_For).Distinct().ToList()
            Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens_Cli_For.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)
            Dim Notas = Contexto.Set(Of View_Movimento_Resumo_NFe)().AsNoTracking().
                Where(Function(N) Ordens_Movimento.Contains(N.Ordem_Movimento) AndAlso N.Modelo = "55" AndAlso N.Protocolo_Autorizacao IsNot Nothing AndAlso N.Protocolo_Autorizacao <> "").
                ToList().GroupBy(Function(N) N.Ordem_Movimento).ToDictionary(Function(G) G.Key, Function(G) G.First())

            For Each D In Dados
                Dim Plano = Planos.FirstOrDefault(Function(P) P.Ordem_Movimento = D.E.Ordem_Movimento)
                If Plano IsNot Nothing AndAlso Plano.Entregue_Em.HasValue Then Continue For
                If Plano Is Nothing Then
                    Plano = New View_Movimento_Entrega With {.Ordem_Movimento = D.E.Ordem_Movimento}
                    Contexto.Set(Of View_Movimento_Entrega)().Add(Plano)
                End If
                Dim Nota As View_Movimento_Resumo_NFe = Nothing
                Notas.TryGetValue(D.E.Ordem_Movimento, Nota)
                Dim Nome_Cliente As String = ""
                Clientes.TryGetValue(D.Ordem_Cli_For, Nome_Cliente)
                With Plano
                    .Sequencia = D.Sequencia
                    .Num_Saida_Tela = CStr(D.Sequencia)
                    .Nome_Cliente = If(Nome_Cliente, "")
                    .Nome_Cidade_Entrega = If(D.E.Cidade, "")
                    .Data_Emissao_NFe = If(Nota Is Nothing, Nothing, Nota.Data_Emissao)
                    .NF_Numero = If(Nota Is Nothing, 0, Nota.Numero)
                End With
                Saidas.Add(Plano)
            Next

            Dim Ocupados = Saidas.Where(Function(S) S.Ordem_Transporte <> 0).Select(Function(S) S.Ordem_Transporte).Distinct().ToList()
            For Each Veiculo In Contexto.Set(Of View_Transporte_Proprio)().Where(Function(V) V.Ordem_Frete = Ordem_Frete).OrderBy(Function(V) V.Nome).ToList()
                ' A vehicle dispatched is out on its trip until its sales come back (Classe_Transporte_Retorno_Entrega).
                If Veiculo.Situacao = Despachado AndAlso Ocupados.Contains(Veiculo.Ordem) Then Continue For
                Dim Ordem_Veiculo = Veiculo.Ordem
                Veiculo.Lista_Movimento_Entrega = New ObservableCollection(Of View_Movimento_Entrega)(Saidas.Where(Function(S) S.Ordem_Transporte = Ordem_Veiculo))
                Veiculos.Add(Veiculo)
            Next
            ' Sales in a vehicle that is out on its trip are not part of this plan.
            Dim Fora = Ocupados.Where(Function(O) Not Veiculos.Any(Function(V) V.Ordem = O)).ToList()
            Saidas = Saidas.Where(Function(S) Not Fora.Contains(S.Ordem_Transporte)).ToList()
        End If
        _Controlador_Entrega.Carregar(Saidas)
        _Lista_Veiculos_Disponiveis = New ObservableCollection(Of View_Transporte_Proprio)(Veiculos)
        Envia_Propriedade_Alterada("Lista_Veiculos_Disponiveis")
    End Sub
#End Region

#Region "NF-e"
    ''' <summary>
    ''' Reads the NF-e (model 55) of the sales of the vehicles into Controlador_NFe.Lista_Selecionada, one per
    ''' sale (a sale with no note gets an empty one, Ordem_Documentos_Fiscais Nothing). Emitir issues and sends
    ''' the notes not authorised yet. Atualiza_NFe_Concluido tells the end (with the notes that could not be
    ''' issued as its error).
    ''' </summary>
    Public Sub Atualiza_Controlador_NFe(Veiculos_Selecionados As IEnumerable(Of View_Transporte_Proprio), Emitir As Boolean)
        Dim Veiculos = Veiculos_Selecionados.ToList()
        ' The end is told on the caller's thread (the screen goes on to write the plan from it).
        Dim Contexto_Chamador = Threading.SynchronizationContext.Current
        Task.Run(Async Function()
                     Dim Erro As Exception = Nothing
                     Try
                         Dim Saidas = Veiculos.Where(Function(V) V.Lista_Movimento_Entrega IsNot Nothing).SelectMany(Function(V) V.Lista_Movimento_Entrega).ToList()
                         Dim Falhas As New List(Of String)
                         If Emitir Then
                             For Each Saida In Saidas
                                 If Nota_Autorizada(Saida.Ordem_Movimento) IsNot Nothing Then Continue For
                                 Try
                                     Dim Movimento As New Classe_Movimento_Saida_Tela_Saida()
                                     If Not Movimento.Acha1(Saida.Ordem_Movimento) Then Throw New InvalidOperationException("A saída não foi encontrada.")
                                     Dim NFe As New Classe_Movimento_NFe(Movimento, Identificacao_Documento.NFe)
                                     NFe.Dados_Hora_Saida_NFe.Data_Saida_Sem_Hora = Date.Today
                                     NFe.Dados_Hora_Saida_NFe.Hora_Saida = Date.Now.ToString("HH:mm")
                                     NFe.Dados_Hora_Saida_NFe.Preenchido = True
                                     If Not Await NFe.Enviar_NFe_Movimento(Identificacao_Documento.NFe) Then
                                         Falhas.Add(Saida.Num_Saida_Tela & ": " & String.Join(" ", NFe.Lista_Erros))
                                     End If
                                 Catch ex As Exception
                                     Falhas.Add(Saida.Num_Saida_Tela & ": " & ex.Message)
                                 End Try
                             Next
                         End If

                         _Controlador_NFe.Lista_Selecionada.Clear()
                         For Each Saida In Saidas
                             Dim Nota = Nota_Autorizada(Saida.Ordem_Movimento)
                             If Nota Is Nothing Then Nota = New View_Movimento_Resumo_NFe With {.Ordem_Movimento = Saida.Ordem_Movimento, .Sequencia = Saida.Sequencia}
                             _Controlador_NFe.Lista_Selecionada.Add(Nota)
                         Next
                         If Falhas.Count > 0 Then Erro = New InvalidOperationException("Não foi possível emitir a NF-e da(s) saída(s):" & vbNewLine & String.Join(vbNewLine, Falhas))
                     Catch ex As Exception
                         Erro = ex
                     End Try
                     If Contexto_Chamador Is Nothing Then
                         RaiseEvent Atualiza_NFe_Concluido(Veiculos, Erro)
                     Else
                         Contexto_Chamador.Post(Sub(Estado) RaiseEvent Atualiza_NFe_Concluido(Veiculos, Erro), Nothing)
                     End If
                 End Function)
    End Sub

    Private Function Nota_Autorizada(Ordem_Movimento As Integer) As View_Movimento_Resumo_NFe
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of View_Movimento_Resumo_NFe)().AsNoTracking().
                FirstOrDefault(Function(N) N.Ordem_Movimento = Ordem_Movimento AndAlso N.Modelo = "55" AndAlso N.Protocolo_Autorizacao IsNot Nothing AndAlso N.Protocolo_Autorizacao <> "")
        End Using
    End Function
#End Region

#Region "Gravação"
    ''' <summary>
    ''' Writes the plan: each sale in the vehicle it was put in (or in none), the vehicles with sales waiting for
    ''' dispatch; Despachar then marks the vehicles given (those with sales) as dispatched. Runs in the background;
    ''' Gravacao_Ou_Despacho_Concluido tells the end.
    ''' </summary>
    Public Sub Gravar(Veiculos_Selecionados As IEnumerable(Of View_Transporte_Proprio), Despachar As Boolean)
        Dim Veiculos = Veiculos_Selecionados.ToList()
        Task.Run(Sub()
                     Dim Erro As Exception = Nothing
                     Try
                         Gravar_Plano(Veiculos, Despachar)
                     Catch ex As Exception
                         Erro = ex
                     End Try
                     RaiseEvent Gravacao_Ou_Despacho_Concluido(Erro, Despachar AndAlso Erro Is Nothing)
                 End Sub)
    End Sub

    Private Sub Gravar_Plano(Veiculos As List(Of View_Transporte_Proprio), Despachar As Boolean)
        Dim Aguardando = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Transporte.Aguardando_Despacho))
        Dim Despachado = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Transporte.Despachado))
        Dim Contexto = Contexto_Lista
        ' The sales' vehicle is kept in their delivery data too.
        Dim Planos = _Controlador_Entrega.Todas.ToList()
        Dim Ordens_Movimento = Planos.Select(Function(P) P.Ordem_Movimento).ToList()
        For Each Entrega In Contexto.Set(Of Movimento_Entrega)().Where(Function(E) Ordens_Movimento.Contains(E.Ordem_Movimento) AndAlso E.Ordem_Frete = _Ordem_Frete).ToList()
            Dim Ordem_Movimento = Entrega.Ordem_Movimento
            Entrega.Ordem_Transporte = Planos.First(Function(P) P.Ordem_Movimento = Ordem_Movimento).Ordem_Transporte
        Next
        ' A sale returned not delivered starts its next trip with no reason (its return kept it until it was planned again).
        For Each Plano In Planos.Where(Function(P) P.Ordem_Transporte <> 0)
            Plano.Motivo = ""
        Next
        For Each Veiculo In _Lista_Veiculos_Disponiveis
            Dim Ordem_Veiculo = Veiculo.Ordem
            Dim Tem_Saidas = Planos.Any(Function(P) P.Ordem_Transporte = Ordem_Veiculo)
            Veiculo.Situacao = If(Despachar AndAlso Tem_Saidas AndAlso Veiculos.Any(Function(V) V.Ordem = Ordem_Veiculo), Despachado, Aguardando)
        Next
        Contexto.SaveChanges()
    End Sub
#End Region

    ''' <summary>
    ''' The sales of the freight of the plan: Lista those not put in a vehicle; the filters of the screen
    ''' (Controlador_Filtros) are kept per branch and user.
    ''' </summary>
    Public Class Saidas_Entrega
        Inherits BindableBase

        Private _Todas As New List(Of View_Movimento_Entrega)
        Private _Lista As New ObservableCollection(Of View_Movimento_Entrega)
        Private _Controlador_Filtros As Filtros_Entrega

        ''' <summary>Every sale of the plan, in a vehicle or not.</summary>
        Public ReadOnly Property Todas As IEnumerable(Of View_Movimento_Entrega)
            Get
                Return _Todas
            End Get
        End Property

        ''' <summary>The sales not put in a vehicle.</summary>
        Public ReadOnly Property Lista As ObservableCollection(Of View_Movimento_Entrega)
            Get
                Return _Lista
            End Get
        End Property

        Public ReadOnly Property Controlador_Filtros As Filtros_Entrega
            Get
                If _Controlador_Filtros Is Nothing Then _Controlador_Filtros = New Filtros_Entrega
                Return _Controlador_Filtros
            End Get
        End Property

        Friend Sub Carregar(Saidas As List(Of View_Movimento_Entrega))
            _Todas = Saidas
            Atualiza_Listas()
        End Sub

        ''' <summary>Builds Lista again from the sales' vehicles (Ordem_Transporte 0: in none), newest first when the filter asks.</summary>
        Public Sub Atualiza_Listas()
            Dim Livres = _Todas.Where(Function(S) S.Ordem_Transporte = 0)
            Livres = If(Controlador_Filtros.ORDENAR_SEQUENCIAS_RECENTES, Livres.OrderByDescending(Function(S) S.Sequencia), Livres.OrderBy(Function(S) S.Sequencia))
            _Lista = New ObservableCollection(Of View_Movimento_Entrega)(Livres)
            Envia_Propriedade_Alterada("Lista")
        End Sub
    End Class

    ''' <summary>The filters of the delivery plan, kept per branch and user (ENTREGA).</summary>
    Public Class Filtros_Entrega
        Inherits Classe_Configuracoes_Filtros

        Public Sub New()
            MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem)),
                       If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)), "ENTREGA", "", True)
        End Sub

        ''' <summary>The sales not put in a vehicle are listed newest first.</summary>
        Public Property ORDENAR_SEQUENCIAS_RECENTES As Boolean
            Get
                Return Valor_Campo_Tipado("ORDENAR_SEQUENCIAS_RECENTES", False)
            End Get
            Set(value As Boolean)
                Valor_Campo("ORDENAR_SEQUENCIAS_RECENTES") = value
                Envia_Propriedade_Alterada("ORDENAR_SEQUENCIAS_RECENTES")
            End Set
        End Property

        ''' <summary>Back to the default filters.</summary>
        Public Sub Limpar_Propriedades()
            ORDENAR_SEQUENCIAS_RECENTES = False
        End Sub
    End Class

End Class
