Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The expedition: the items of a sale whose stock is effected are checked out one by one
''' (read by code, a unit or a whole line at a time, with their serial numbers or lots when the
''' sale's operation asks for them at the expedition). An item is checked when its whole quantity
''' was read; Confirmar_Item_Conferencia() writes the items checked and, when all are, marks the
''' sale's expedition as released (Situacao_Expedicao.Liberado). While the screen works the sale is
''' Pendente (nothing read) or Conferido (items read, not written).
''' </summary>
Public Class Classe_Movimento_Expedicao
    Inherits BindableBase

    Private ReadOnly _Controlador_Movimento As New Classe_Movimento_Saida_Tela_Saida_Expedicao
    Private _Controlador_Configuracoes As Classe_Movimento_Expedicao_Configuracoes
    Private ReadOnly _Qtde_Lida As New Dictionary(Of Movimento_Item, Decimal)
    Private ReadOnly _Series_Lidas As New Dictionary(Of Movimento_Item, List(Of String))
    Private _Lista_Exibicao As New ObservableCollection(Of Movimento_Item)
    Private _Texto_Filtro As String = ""
    Private _Codigo_Localizado As String = ""

    Public Sub New()
        _Controlador_Movimento.Nova_Linha()
        _Controlador_Movimento.Controlador_Itens.Nova_Linha()
        ' A sale read (Carregar_Movimento_Completo) starts its checking out.
        AddHandler _Controlador_Movimento.Controlador_Itens_Pesquisa_Concluida, AddressOf Movimento_Carregado
    End Sub

    ''' <summary>The sale being checked out.</summary>
    Public ReadOnly Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida_Expedicao
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    ''' <summary>The settings of the screen.</summary>
    Public ReadOnly Property Controlador_Configuracoes As Classe_Movimento_Expedicao_Configuracoes
        Get
            If _Controlador_Configuracoes Is Nothing Then _Controlador_Configuracoes = New Classe_Movimento_Expedicao_Configuracoes
            Return _Controlador_Configuracoes
        End Get
    End Property

    ''' <summary>Serial-number items are read one serial at a time (the reader mode): each serial read must be one of the item's.</summary>
    Public Property Validar_Series_Informadas As Boolean

    ''' <summary>The sale's operation asks for the serial numbers at the expedition.</summary>
    Public ReadOnly Property Exige_Serie As Boolean
        Get
            Dim Operacao = Operacao_Movimento()
            Return Operacao IsNot Nothing AndAlso Operacao.Series_Tela_Expedicao
        End Get
    End Property

    ''' <summary>The sale's operation asks for the lots at the expedition.</summary>
    Public ReadOnly Property Exige_Lote As Boolean
        Get
            Dim Operacao = Operacao_Movimento()
            Return Operacao IsNot Nothing AndAlso Operacao.Lotes_Tela_Expedicao
        End Get
    End Property

    Private Function Operacao_Movimento() As Operacoes
        If _Controlador_Movimento.Linha Is Nothing OrElse _Controlador_Movimento.Controlador_Operacoes Is Nothing Then Return Nothing
        Return _Controlador_Movimento.Controlador_Operacoes.Linha
    End Function

    ''' <summary>The items of the sale shown (its products, those whose code or name holds the text typed).</summary>
    Public ReadOnly Property Lista_Exibicao As ObservableCollection(Of Movimento_Item)
        Get
            Return _Lista_Exibicao
        End Get
    End Property

    ''' <summary>Shows the items whose code or name holds Texto (all for an empty text).</summary>
    Public Sub Filtrar_Lista_Exibicao(Texto As String)
        _Texto_Filtro = If(Texto, "").Trim()
        Dim Itens As IEnumerable(Of Movimento_Item) = Itens_Produtos()
        If _Texto_Filtro <> "" Then
            Dim T = _Texto_Filtro.ToUpperInvariant()
            Itens = Itens.Where(Function(I) If(I.Linha_Banco_Dados.Codigo, "").ToUpperInvariant().Contains(T) OrElse If(I.Linha_Banco_Dados.Nome, "").ToUpperInvariant().Contains(T))
        End If
        _Lista_Exibicao = New ObservableCollection(Of Movimento_Item)(Itens)
        Envia_Propriedade_Alterada("Lista_Exibicao")
    End Sub

    Private Function Itens_Produtos() As List(Of Movimento_Item)
        If _Controlador_Movimento.Linha Is Nothing OrElse _Controlador_Movimento.Linha.Ordem = 0 Then Return New List(Of Movimento_Item)
        Return _Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos
    End Function

    ''' <summary>Back to no sale: nothing read, a blank item to read.</summary>
    Public Sub Limpar_Movimento()
        _Qtde_Lida.Clear()
        _Series_Lidas.Clear()
        _Controlador_Movimento.Nova_Linha()
        _Controlador_Movimento.Controlador_Itens.Nova_Linha()
        Filtrar_Lista_Exibicao("")
    End Sub

    ''' <summary>
    ''' After the sale is read: its expedition starts Pendente (Conferido when its items were checked before and
    ''' not all), the items' reading starts from what was written, and the list shows its products.
    ''' </summary>
    Private Sub Movimento_Carregado()
        _Qtde_Lida.Clear()
        _Series_Lidas.Clear()
        Dim Itens = Itens_Produtos()
        If _Controlador_Movimento.Linha IsNot Nothing AndAlso _Controlador_Movimento.Linha.Ordem <> 0 Then
            For Each Item In Itens
                _Qtde_Lida(Item) = If(Item.Linha_Banco_Dados.Conferido_Expedicao, Item.Linha_Banco_Dados.Quantidade, 0D)
                ' The serial panel takes only a serial number the branch has available (Localiza), as the sale's does.
                Item.Controlador_Movimento_Item_Serie.Verificar_Configuracao = True
            Next
            Dim Situacao = If(Itens.Any(Function(I) I.Linha_Banco_Dados.Conferido_Expedicao) AndAlso Not Itens.All(Function(I) I.Linha_Banco_Dados.Conferido_Expedicao),
                              S9_Ambiente.Enumerador.Movimento.Situacao_Expedicao.Conferido, S9_Ambiente.Enumerador.Movimento.Situacao_Expedicao.Pendente)
            If Not Itens.All(Function(I) I.Linha_Banco_Dados.Conferido_Expedicao) OrElse Itens.Count = 0 Then
                _Controlador_Movimento.Linha.Situacao_Expedicao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao))
            End If
        End If
        _Controlador_Movimento.Controlador_Itens.Nova_Linha()
        Filtrar_Lista_Exibicao(_Texto_Filtro)
    End Sub

    ''' <summary>
    ''' Makes the item of the sale with the code read the current one; the code of a size, colour or edition must be
    ''' the item's complete code. Throws Campo_Incorreto ("Item Inexistente") when the sale has no such item.
    ''' </summary>
    Public Sub Localiza_Produto_Lista_Conferencia(Codigo As String, Tipo_Contagem As Enumerador.Teclado_Leitor_Contagem)
        Dim Texto = If(Codigo, "").Trim()
        Dim Itens = Itens_Produtos()
        Libera_Item_Localizado()
        ' An item not checked yet comes first when the sale holds the product more than once.
        Dim Item = Itens.Where(Function(I) String.Equals(I.Linha_Banco_Dados.Codigo_Completo, Texto, StringComparison.OrdinalIgnoreCase) OrElse
                                          String.Equals(I.Linha_Banco_Dados.Codigo, Texto, StringComparison.OrdinalIgnoreCase)).
                   OrderBy(Function(I) I.Linha_Banco_Dados.Conferido_Expedicao).FirstOrDefault()
        If Item Is Nothing Then Throw New Campo_Incorreto("Item Inexistente", "O produto " & Texto & " não pertence a esta saída.")
        _Controlador_Movimento.Controlador_Itens.Linha = Item
        _Codigo_Localizado = Item.Linha_Banco_Dados.Codigo
    End Sub

    ''' <summary>
    ''' The code boxes are bound to the current line: a code typed over the item found before (refused, or not yet read)
    ''' leaves that item its own code and goes on a new line (with Codigo, the code typed that is kept there).
    ''' </summary>
    Public Sub Libera_Item_Localizado(Optional Codigo As String = "")
        Dim Atual = _Controlador_Movimento.Controlador_Itens.Linha
        If Atual IsNot Nothing AndAlso Itens_Produtos().Contains(Atual) Then
            Atual.Linha_Banco_Dados.Codigo = _Codigo_Localizado
            _Controlador_Movimento.Controlador_Itens.Nova_Linha()
            If Codigo <> "" Then _Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Codigo = Codigo
        End If
    End Sub

    ''' <summary>
    ''' Reads Item: its Qtde_Conferir is added to what was read of it; a serial-number or lot item needs its serial
    ''' numbers or lots when the operation asks for them (one serial of the item per unit in the reader mode, all of
    ''' them otherwise). The whole quantity read makes the item checked. Throws Campo_Incorreto ("Item Inexistente",
    ''' "Item Conferido", "Item Conferido Séries", "Item Conferido Lotes") for what is refused. A new blank item
    ''' follows.
    ''' </summary>
    Public Sub Confirmar_Item_Conferencia(Item As Movimento_Item)
        Dim Itens = Itens_Produtos()
        If Item Is Nothing OrElse Not Itens.Contains(Item) Then Throw New Campo_Incorreto("Item Inexistente", "Informe um produto desta saída.")
        Dim Dados = Item.Linha_Banco_Dados
        If Dados.Conferido_Expedicao Then Throw New Campo_Incorreto("Item Conferido", "O item " & Dados.Codigo & " já foi conferido.")
        Dim Qtde = If(Dados.Qtde_Conferir <= 0, 1D, Dados.Qtde_Conferir)
        Dim Lida As Decimal = 0
        _Qtde_Lida.TryGetValue(Item, Lida)
        If Lida + Qtde > Dados.Quantidade Then
            Throw New Campo_Incorreto("Item Conferido", "A quantidade lida do item " & Dados.Codigo & " passa da quantidade da saída (" & Dados.Quantidade & ").")
        End If

        Dim Tipo_Serie = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie))
        Dim Tipo_Lote = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote))
        If Dados.Tipo = Tipo_Serie AndAlso Exige_Serie Then
            Dim Series = If(Dados.NView_Movimento_Prod_Serv_Serie, New List(Of View_Movimento_Prod_Serv_Serie)).Select(Function(S) If(S.Serie, "")).ToList()
            If Validar_Series_Informadas Then
                Dim Serie = If(TryCast(Item, Movimento_Item_Saida)?.Serie, "").Trim()
                If Serie = "" Then Throw New Campo_Incorreto("Item Conferido Séries", "Informe a série do item " & Dados.Codigo & ".")
                If Not Series.Contains(Serie, StringComparer.OrdinalIgnoreCase) Then Throw New Campo_Incorreto("Item Conferido Séries", "A série " & Serie & " não pertence ao item " & Dados.Codigo & " desta saída.")
                Dim Lidas As List(Of String) = Nothing
                If Not _Series_Lidas.TryGetValue(Item, Lidas) Then
                    Lidas = New List(Of String)
                    _Series_Lidas(Item) = Lidas
                End If
                If Lidas.Contains(Serie, StringComparer.OrdinalIgnoreCase) Then Throw New Campo_Incorreto("Item Conferido Séries", "A série " & Serie & " já foi lida.")
                Lidas.Add(Serie)
            ElseIf Series.Count < Dados.Quantidade Then
                Throw New Campo_Incorreto("Item Conferido Séries", "Informe as séries do item " & Dados.Codigo & ".")
            End If
        ElseIf Dados.Tipo = Tipo_Lote AndAlso Exige_Lote Then
            Dim Lotes = If(Dados.NView_Movimento_Prod_Serv_Lote, New List(Of View_Movimento_Prod_Serv_Lote)).ToList()
            Dim Lote = If(TryCast(Item, Movimento_Item_Saida)?.Lote, "").Trim()
            If Lote <> "" Then
                If Not Lotes.Any(Function(L) String.Equals(L.Lote, Lote, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New Campo_Incorreto("Item Conferido Lotes", "O lote " & Lote & " não pertence ao item " & Dados.Codigo & " desta saída.")
                End If
            ElseIf Lotes.Sum(Function(L) L.Quantidade_Itens) < Dados.Quantidade Then
                Throw New Campo_Incorreto("Item Conferido Lotes", "Informe os lotes do item " & Dados.Codigo & ".")
            End If
        End If

        _Qtde_Lida(Item) = Lida + Qtde
        If _Qtde_Lida(Item) >= Dados.Quantidade Then Dados.Conferido_Expedicao = True
        _Controlador_Movimento.Linha.Situacao_Expedicao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Situacao_Expedicao.Conferido))
        _Controlador_Movimento.Controlador_Itens.Nova_Linha()
        Filtrar_Lista_Exibicao(_Texto_Filtro)
    End Sub

    ''' <summary>The last writing of the expedition failed: why (empty when it was written).</summary>
    Public Property Mensagem_Erro As String = ""

    ''' <summary>
    ''' Writes the expedition of the sale: the items checked keep it, with the lots and serial numbers their panels gave
    ''' them, marked as a movement's save marks them (Marcar_Lotes_Series: they count in the stock, a serial number is
    ''' taken), and the sale with every item checked is released (Liberado), then the screen is left for the next sale.
    ''' The rows written are the screen's as written. A failure is kept in Mensagem_Erro.
    ''' </summary>
    Public Function Confirmar_Item_Conferencia() As Task
        Dim Movimento_Atual = _Controlador_Movimento.Linha
        If Movimento_Atual Is Nothing OrElse Movimento_Atual.Ordem = 0 Then Return Task.CompletedTask
        Dim Ordem_Movimento = Movimento_Atual.Ordem
        Dim Itens_Conferidos = Itens_Produtos().Select(Function(I) I.Linha_Banco_Dados).Where(Function(I) I.Conferido_Expedicao).ToList()
        Dim Conferidos = Itens_Conferidos.Select(Function(I) I.Ordem).ToList()
        Dim Todos = Itens_Produtos().All(Function(I) I.Linha_Banco_Dados.Conferido_Expedicao)
        Dim Contexto_Chamador = Threading.SynchronizationContext.Current
        Return Task.Run(Sub()
                            Try
                                Dim Novos As New List(Of Object)
                                Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                    _Controlador_Movimento.Controlador_Itens.Registrar_Lotes_Series(Contexto, Ordem_Movimento)
                                    Dim Gravados = Contexto.Set(Of View_Movimento_Prod_Serv)().Where(Function(I) I.Ordem_Movimento = Ordem_Movimento).ToList()
                                    For Each Linha_Item In Gravados
                                        Linha_Item.Conferido_Expedicao = Conferidos.Contains(Linha_Item.Ordem)
                                        Dim Tela = Itens_Conferidos.FirstOrDefault(Function(I) I.Ordem = Linha_Item.Ordem)
                                        If Tela Is Nothing Then Continue For
                                        For Each Lote In Tela.NView_Movimento_Prod_Serv_Lote.Where(Function(L) L.Ordem = 0).ToList() : Linha_Item.NView_Movimento_Prod_Serv_Lote.Add(Lote) : Novos.Add(Lote) : Next
                                        For Each Serie In Tela.NView_Movimento_Prod_Serv_Serie.Where(Function(S) S.Ordem = 0).ToList() : Linha_Item.NView_Movimento_Prod_Serv_Serie.Add(Serie) : Novos.Add(Serie) : Next
                                    Next
                                    _Controlador_Movimento.Controlador_Itens.Marcar_Lotes_Series(Contexto, Gravados)
                                    Dim Linha_Movimento = Contexto.Set(Of S9_Classe_Dados.Movimento)().FirstOrDefault(Function(M) M.Ordem = Ordem_Movimento)
                                    If Linha_Movimento IsNot Nothing AndAlso Todos Then
                                        Linha_Movimento.Situacao_Expedicao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Situacao_Expedicao.Liberado))
                                    End If
                                    Contexto.SaveChanges()
                                End Using
                                For Each Novo In Novos
                                    _Controlador_Movimento.Contexto_Linha.Entry(Novo).State = System.Data.Entity.EntityState.Unchanged
                                Next
                                Mensagem_Erro = ""
                                If Todos Then
                                    If Contexto_Chamador Is Nothing Then Limpar_Movimento() Else Contexto_Chamador.Send(Sub(Estado) Limpar_Movimento(), Nothing)
                                End If
                            Catch ex As Exception
                                Mensagem_Erro = ex.Message
                            End Try
                        End Sub)
    End Function

End Class
