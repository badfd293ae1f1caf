Imports System.Collections.ObjectModel
Imports System.Windows.Threading
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The products of a stock count (Classe_Contagem_Estoque.Controlador_Contagem_Produtos): Lista holds its items
''' (View_Contagem_Estoque_Itens, read from Contagem_Estoque_Itens with the product, its lots and series); the keyboard
''' or a collector file adds quantities read to the item of the product (and its grid item, edition, lot or series),
''' each item written at once (Gravar_Contagem_Estoque_Item).
''' </summary>
Public Class Classe_Contagem_Estoque_Produtos
    Inherits S9Classe_Dados(Of Contagem_Estoque_Itens)

    Public Sub New(Ordem_Contagem As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Contagem = Ordem_Contagem
        Inicia_Lista_Nao_Editavel(Of View_Contagem_Estoque_Itens)()
    End Sub

    Public Property Ordem_Contagem As Integer

    Private _Produto_Atual As New View_Prod_Serv_Resumido_Saida
    ''' <summary>The product of the code read last.</summary>
    Public Property Produto_Atual As View_Prod_Serv_Resumido_Saida
        Get
            Return _Produto_Atual
        End Get
        Set(value As View_Prod_Serv_Resumido_Saida)
            _Produto_Atual = If(value, New View_Prod_Serv_Resumido_Saida)
            Envia_Propriedade_Alterada("Produto_Atual")
        End Set
    End Property

    Private _Qtde As Decimal = 1
    ''' <summary>The quantity each code read adds.</summary>
    Public Property Qtde As Decimal
        Get
            Return _Qtde
        End Get
        Set(value As Decimal)
            _Qtde = value
            Envia_Propriedade_Alterada("Qtde")
            Envia_Propriedade_Alterada("Qtde_Texto")
        End Set
    End Property

    Public Property Qtde_Texto As String
        Get
            Return Qtde.ToString()
        End Get
        Set(value As String)
            Dim Valor As Decimal
            If Decimal.TryParse(value, Valor) Then Qtde = Valor
        End Set
    End Property

    Private _Lote As String = ""
    ''' <summary>The lot the next count adds to (the keyboard panel shows it, the lot search fills it).</summary>
    Public Property Lote As String
        Get
            Return _Lote
        End Get
        Set(value As String)
            SetProperty(_Lote, value)
        End Set
    End Property
    Private _Serie As String = ""
    ''' <summary>The serial number the next count adds (the serial panel shows and edits it).</summary>
    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            _Serie = value
            Envia_Propriedade_Alterada("Serie")
        End Set
    End Property
    Private _Data_Fabricacao As Date?, _Data_Validade As Date?
    Public Property Data_Fabricacao As Date?
        Get
            Return _Data_Fabricacao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Fabricacao, value)
        End Set
    End Property
    Public Property Data_Validade As Date?
        Get
            Return _Data_Validade
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade, value)
        End Set
    End Property

    ''' <summary>The grid item (colour and size) chosen for a grid product.</summary>
    Public Property Prod_Serv_Grade As View_Prod_Serv_Grade

    ''' <summary>The edition chosen for an edition product.</summary>
    Public Property Prod_Serv_Edicao As View_Prod_Serv_Edicao

    ''' <summary>Whether the last code read is of a grid product without its colour and size.</summary>
    Public Property Mostra_Msg_Grade As Boolean

    ''' <summary>Whether the last code read is of an edition product without its edition.</summary>
    Public Property Mostra_Msg_Edicao As Boolean

    ''' <summary>While set, a code that fails is not put in Lista_Produtos_Erros (the lots and series screens show it).</summary>
    Public Property Parar_Erro As Boolean

    Private _Lista_Produtos_Lidos As ObservableCollection(Of Linha_Leitura_Contagem)
    ''' <summary>The codes read (Nothing starts a new list).</summary>
    Public Property Lista_Produtos_Lidos As ObservableCollection(Of Linha_Leitura_Contagem)
        Get
            If _Lista_Produtos_Lidos Is Nothing Then _Lista_Produtos_Lidos = New ObservableCollection(Of Linha_Leitura_Contagem)
            Return _Lista_Produtos_Lidos
        End Get
        Set(value As ObservableCollection(Of Linha_Leitura_Contagem))
            _Lista_Produtos_Lidos = value
            Envia_Propriedade_Alterada("Lista_Produtos_Lidos")
        End Set
    End Property

    Private _Lista_Produtos_Erros As ObservableCollection(Of Linha_Leitura_Contagem)
    ''' <summary>The codes read that are not in the count, with why (Nothing starts a new list).</summary>
    Public Property Lista_Produtos_Erros As ObservableCollection(Of Linha_Leitura_Contagem)
        Get
            If _Lista_Produtos_Erros Is Nothing Then _Lista_Produtos_Erros = New ObservableCollection(Of Linha_Leitura_Contagem)
            Return _Lista_Produtos_Erros
        End Get
        Set(value As ObservableCollection(Of Linha_Leitura_Contagem))
            _Lista_Produtos_Erros = value
            Envia_Propriedade_Alterada("Lista_Produtos_Erros")
        End Set
    End Property

    Private _Foto_Produto_Atual As String
    Public Property Foto_Produto_Atual As String
        Get
            Return _Foto_Produto_Atual
        End Get
        Set(value As String)
            _Foto_Produto_Atual = value
            Envia_Propriedade_Alterada("Foto_Produto_Atual")
        End Set
    End Property

    Public ReadOnly Property Itens As IEnumerable(Of View_Contagem_Estoque_Itens)
        Get
            Return Lista.Cast(Of View_Contagem_Estoque_Itens)()
        End Get
    End Property

    ''' <summary>The items of a count with their product, grid item, edition, lots and series, by name.</summary>
    Public Shared Function Itens_Da_Contagem(Contexto As S9DbContext, Ordem_Contagem As Integer) As List(Of View_Contagem_Estoque_Itens)
        Dim Linhas = (From I In Contexto.Set(Of Contagem_Estoque_Itens)().AsNoTracking()
                      Where I.Ordem_Contagem_Estoque = Ordem_Contagem
                      Join P In Contexto.Set(Of Prod_Serv)().AsNoTracking() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                      Select I, P.Codigo, P.Nome, P.Qtde_Fracionada_Casas_Decimais).ToList()
        Dim Ordens = Linhas.Select(Function(L) L.I.Ordem).ToList()
        Dim Lotes = Contexto.Set(Of Contagem_Estoque_Itens_Lotes)().Where(Function(L) Ordens.Contains(L.Ordem_Contagem_Estoque_Item)).ToList()
        Dim Series = Contexto.Set(Of Contagem_Estoque_Itens_Series)().Where(Function(S) Ordens.Contains(S.Ordem_Contagem_Estoque_Item)).ToList()
        Dim Grades = Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking().ToList()
        Dim Edicoes = Contexto.Set(Of View_Prod_Serv_Edicao)().AsNoTracking().ToList()
        Return Linhas.Select(Function(L) Montar_Item(L.I, L.Codigo, L.Nome, L.Qtde_Fracionada_Casas_Decimais,
                                                     Grades.FirstOrDefault(Function(G) G.Ordem_Prod_Serv = L.I.Ordem_Prod_Serv AndAlso G.Ordem_Cor = L.I.Ordem_Cor AndAlso G.Ordem_Tamanho = L.I.Ordem_Tamanho),
                                                     Edicoes.FirstOrDefault(Function(E) E.Ordem = L.I.Ordem_Edicao AndAlso L.I.Ordem_Edicao <> 0),
                                                     Lotes.Where(Function(X) X.Ordem_Contagem_Estoque_Item = L.I.Ordem),
                                                     Series.Where(Function(X) X.Ordem_Contagem_Estoque_Item = L.I.Ordem))).
                      OrderBy(Function(V) V.Nome).ToList()
    End Function

    Private Shared Function Montar_Item(I As Contagem_Estoque_Itens, Codigo As String, Nome As String, Casas As Decimal, Grade As View_Prod_Serv_Grade, Edicao As View_Prod_Serv_Edicao,
                                        Lotes As IEnumerable(Of Contagem_Estoque_Itens_Lotes), Series As IEnumerable(Of Contagem_Estoque_Itens_Series)) As View_Contagem_Estoque_Itens
        Return New View_Contagem_Estoque_Itens With {
            .Ordem = I.Ordem, .Ordem_Contagem_Estoque = I.Ordem_Contagem_Estoque, .Ordem_Prod_Serv = I.Ordem_Prod_Serv,
            .Codigo = If(Grade IsNot Nothing, Grade.Codigo, If(Edicao IsNot Nothing, Edicao.Codigo_Completo, Codigo)), .Nome = Nome,
            .Ordem_Cor = I.Ordem_Cor, .Ordem_Tamanho = I.Ordem_Tamanho, .Ordem_Edicao = I.Ordem_Edicao,
            .Nome_Cor = If(Grade Is Nothing, "", Grade.Nome_Cor), .Nome_Tamanho = If(Grade Is Nothing, "", Grade.Nome_Tamanho), .Nome_Edicao = If(Edicao Is Nothing, "", Edicao.Nome),
            .Qtde_Existente = I.Qtde_Existente, .Qtde_Digitada = I.Qtde_Digitada, .Diferenca = I.Diferenca, .Corrigir = I.Corrigir,
            .Qtde_Fracionada_Casas_Decimais = Casas,
            .NContagem_Estoque_Itens_Lotes = New ObservableCollection(Of Contagem_Estoque_Itens_Lotes)(Lotes),
            .NContagem_Estoque_Itens_Series = New ObservableCollection(Of Contagem_Estoque_Itens_Series)(Series)}
    End Function

    ''' <summary>Reads the items of the count into Lista.</summary>
    Public Overrides Sub Pesquisar()
        Contexto_Lista = Nothing
        Inicia_Lista_Nao_Editavel(Itens_Da_Contagem(Contexto_Lista, Ordem_Contagem))
    End Sub

    ''' <summary>
    ''' Finds the product of the code read (a grid or edition product without its item is marked for the screen to ask it);
    ''' a code of no product leaves an empty product of that code, which Carrega_Qtde_Teclado refuses.
    ''' </summary>
    Public Sub Acha_Produto(Codigo As String)
        Dim Achado = Funcoes_Util_Dados.Encontra_Produto(Codigo, 0, True, True)
        Mostra_Msg_Grade = False
        Mostra_Msg_Edicao = False
        If Not Achado.Existe Then
            Produto_Atual = New View_Prod_Serv_Resumido_Saida With {.Codigo = Codigo}
            Exit Sub
        End If
        Produto_Atual = New View_Prod_Serv_Resumido_Saida With {.Ordem = Achado.Ordem, .Codigo = Achado.Codigo, .Nome = Achado.Nome, .Tipo = Achado.Tipo,
                                                               .Ordem_Cor = Achado.Ordem_Cor, .Ordem_Tamanho = Achado.Ordem_Tamanho, .Ordem_Edicao = Achado.Ordem_Edicao,
                                                               .Qtde_Fracionada_Casas_Decimais = Achado.Qtde_Fracionada_Casas_Decimais}
        Dim Grade_Escolhida = Prod_Serv_Grade IsNot Nothing AndAlso Prod_Serv_Grade.Ordem_Prod_Serv = Achado.Ordem
        Dim Edicao_Escolhida = Prod_Serv_Edicao IsNot Nothing AndAlso Prod_Serv_Edicao.Ordem_Prod_Serv = Achado.Ordem
        If Grade_Escolhida Then
            Produto_Atual.Ordem_Cor = Prod_Serv_Grade.Ordem_Cor
            Produto_Atual.Ordem_Tamanho = Prod_Serv_Grade.Ordem_Tamanho
        End If
        If Edicao_Escolhida Then Produto_Atual.Ordem_Edicao = Prod_Serv_Edicao.Ordem
        Mostra_Msg_Grade = Achado.Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade)) AndAlso Produto_Atual.Ordem_Cor = 0 AndAlso Produto_Atual.Ordem_Tamanho = 0
        Mostra_Msg_Edicao = Achado.Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Edicao)) AndAlso Produto_Atual.Ordem_Edicao = 0
    End Sub

    ''' <summary>The item of the count of a product (and its grid item or edition); Nothing when the count has none.</summary>
    Public Shared Function Item_Do_Produto(Itens As IEnumerable(Of View_Contagem_Estoque_Itens), Produto As View_Prod_Serv_Resumido_Saida) As View_Contagem_Estoque_Itens
        Return Itens.FirstOrDefault(Function(I) I.Ordem_Prod_Serv = Produto.Ordem AndAlso I.Ordem_Cor = Produto.Ordem_Cor AndAlso
                                                I.Ordem_Tamanho = Produto.Ordem_Tamanho AndAlso I.Ordem_Edicao = Produto.Ordem_Edicao)
    End Function

    ''' <summary>
    ''' Adds the quantity (Qtde; one unit for a series) of the product read (Produto, or Produto_Atual) to its item of the
    ''' count with the lot or series given, and writes it; a code of no product (Campo_Obrigatorio_Branco of Produto), a
    ''' product the count lacks or a series already counted is refused (and listed in Lista_Produtos_Erros unless Parar_Erro).
    ''' </summary>
    Public Sub Carrega_Qtde_Teclado(Optional Produto As View_Prod_Serv_Resumido_Saida = Nothing, Optional Despachante As Dispatcher = Nothing, Optional Por_Serie As Boolean = False)
        Dim Lido = If(Produto, Produto_Atual)
        Try
            If Lido.Ordem = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Produto", "Produto não encontrado: " & Lido.Codigo & ".")
            Dim Item = Item_Do_Produto(Itens, Lido)
            If Item Is Nothing Then Throw New Exception("O produto " & Lido.Codigo & " não faz parte desta contagem.")
            Dim Quantidade = If(Por_Serie OrElse Not String.IsNullOrWhiteSpace(Serie), 1D, Qtde)
            If Not String.IsNullOrWhiteSpace(Serie) Then
                Dim Numero = Serie.Trim()
                If Item.NContagem_Estoque_Itens_Series.Any(Function(S) S.Serie = Numero) Then Throw New Exception("A série " & Numero & " já foi contada.")
                Item.NContagem_Estoque_Itens_Series.Add(New Contagem_Estoque_Itens_Series With {.Ordem_Contagem_Estoque_Item = Item.Ordem, .Serie = Numero})
            ElseIf Not String.IsNullOrWhiteSpace(Lote) Then
                Dim Nome_Lote = Lote.Trim()
                Dim Do_Lote = Item.NContagem_Estoque_Itens_Lotes.FirstOrDefault(Function(L) L.Lote = Nome_Lote)
                If Do_Lote Is Nothing Then
                    Do_Lote = New Contagem_Estoque_Itens_Lotes With {.Ordem_Contagem_Estoque_Item = Item.Ordem, .Lote = Nome_Lote, .Data_Fabricacao = Data_Fabricacao, .Data_Validade = Data_Validade}
                    Item.NContagem_Estoque_Itens_Lotes.Add(Do_Lote)
                End If
                Do_Lote.Quantidade += Quantidade
            End If
            Item.Qtde_Digitada = Item.Qtde_Digitada.GetValueOrDefault() + Quantidade
            Gravar_Contagem_Estoque_Item(Item)
            Dim Lida As New Linha_Leitura_Contagem With {.Codigo = Item.Codigo, .Nome = Item.Nome, .Quantidade = Quantidade, .Mensagem = "",
                                                        .Descricao_Dinamica = If(Item.Ordem_Edicao <> 0, Item.Nome_Edicao, If(Item.Ordem_Cor <> 0 OrElse Item.Ordem_Tamanho <> 0, Item.Nome_Cor & " / " & Item.Nome_Tamanho, "")),
                                                        .Qtde_Fracionada_Casas_Decimais = Item.Qtde_Fracionada_Casas_Decimais, .Lote = Lote, .Data_Fabricacao = Data_Fabricacao,
                                                        .Data_Validade = Data_Validade, .Serie = Serie}
            Na_Tela(Despachante, Sub() Lista_Produtos_Lidos.Insert(0, Lida))
        Catch ex As Exception
            If Not Parar_Erro Then Na_Tela(Despachante, Sub() Lista_Produtos_Erros.Insert(0, New Linha_Leitura_Contagem With {.Codigo = Lido.Codigo, .Nome = Lido.Nome, .Quantidade = Qtde, .Mensagem = ex.Message}))
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads a collector file (no name: the user chooses it): one code per line, optionally followed by ";" or a tab and
    ''' the quantity; each line is counted as the keyboard does, a refused one listed in Lista_Produtos_Erros.
    ''' </summary>
    Public Sub Carrega_Arquivo_Coletor_Padrao(Caminho As String, Despachante As Dispatcher)
        If String.IsNullOrWhiteSpace(Caminho) AndAlso Despachante IsNot Nothing Then
            Despachante.Invoke(Sub()
                                   Dim Escolha As New Microsoft.Win32.OpenFileDialog With {.Filter = "Arquivos do coletor (*.txt;*.csv)|*.txt;*.csv|Todos os arquivos|*.*"}
                                   If Escolha.ShowDialog() = True Then Caminho = Escolha.FileName
                               End Sub)
        End If
        If String.IsNullOrWhiteSpace(Caminho) Then Exit Sub
        Dim Qtde_Anterior = Qtde
        Try
            For Each Leitura In Ler_Coletor(IO.File.ReadAllLines(Caminho))
                Try
                    Acha_Produto(Leitura.Key)
                    Qtde = Leitura.Value
                    Carrega_Qtde_Teclado(Nothing, Despachante)
                Catch ex As Exception
                    If Lista_Produtos_Erros.All(Function(E) E.Codigo <> Leitura.Key) Then
                        Na_Tela(Despachante, Sub() Lista_Produtos_Erros.Insert(0, New Linha_Leitura_Contagem With {.Codigo = Leitura.Key, .Quantidade = Leitura.Value, .Mensagem = ex.Message}))
                    End If
                End Try
            Next
        Finally
            Qtde = Qtde_Anterior
        End Try
    End Sub

    ''' <summary>The codes and quantities of the lines of a collector file (a line without quantity counts one).</summary>
    Public Shared Function Ler_Coletor(Linhas As IEnumerable(Of String)) As List(Of KeyValuePair(Of String, Decimal))
        Dim Lidas As New List(Of KeyValuePair(Of String, Decimal))
        For Each Linha_Arquivo In Linhas
            Dim Partes = If(Linha_Arquivo, "").Split({";"c, vbTab(0), ","c}, StringSplitOptions.RemoveEmptyEntries)
            If Partes.Length = 0 OrElse Partes(0).Trim() = "" Then Continue For
            Dim Quantidade As Decimal = 1
            If Partes.Length > 1 AndAlso Not Decimal.TryParse(Partes(1).Trim(), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, Quantidade) Then Quantidade = 1
            Lidas.Add(New KeyValuePair(Of String, Decimal)(Partes(0).Trim(), Quantidade))
        Next
        Return Lidas
    End Function

    ''' <summary>Writes an item of the count (its quantity typed, difference, correction, lots and series) at once.</summary>
    Public Sub Gravar_Contagem_Estoque_Item(Item As View_Contagem_Estoque_Itens)
        Item.Diferenca = If(Item.Qtde_Digitada.HasValue, Item.Qtde_Digitada.Value - Item.Qtde_Existente, 0D)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Linha_Item = Contexto.Set(Of Contagem_Estoque_Itens)().Find(Item.Ordem)
            If Linha_Item Is Nothing Then Throw New Exception("O item não está mais na contagem.")
            Linha_Item.Qtde_Digitada = Item.Qtde_Digitada
            Linha_Item.Diferenca = Item.Diferenca
            Linha_Item.Corrigir = Item.Corrigir
            Linha_Item.Data_Alteracao = Date.Now
            Linha_Item.Ordem_Funcionario_Alteracao = Ambiente.Usuario_Atual.Instancia.Ordem
            Dim Ordem_Item = Item.Ordem
            Dim Lotes = Contexto.Set(Of Contagem_Estoque_Itens_Lotes)().Where(Function(L) L.Ordem_Contagem_Estoque_Item = Ordem_Item).ToList()
            Contexto.Set(Of Contagem_Estoque_Itens_Lotes)().RemoveRange(Lotes.Where(Function(L) Not Item.NContagem_Estoque_Itens_Lotes.Any(Function(X) X.Ordem = L.Ordem)))
            For Each Lote_Item In Item.NContagem_Estoque_Itens_Lotes
                If Lote_Item.Ordem = 0 Then
                    Contexto.Set(Of Contagem_Estoque_Itens_Lotes)().Add(Lote_Item)
                Else
                    Contexto.Entry(Lotes.First(Function(L) L.Ordem = Lote_Item.Ordem)).CurrentValues.SetValues(Lote_Item)
                End If
            Next
            Dim Series = Contexto.Set(Of Contagem_Estoque_Itens_Series)().Where(Function(S) S.Ordem_Contagem_Estoque_Item = Ordem_Item).ToList()
            Contexto.Set(Of Contagem_Estoque_Itens_Series)().RemoveRange(Series.Where(Function(S) Not Item.NContagem_Estoque_Itens_Series.Any(Function(X) X.Ordem = S.Ordem)))
            For Each Serie_Item In Item.NContagem_Estoque_Itens_Series.Where(Function(S) S.Ordem = 0)
                Contexto.Set(Of Contagem_Estoque_Itens_Series)().Add(Serie_Item)
            Next
            Contexto.SaveChanges()
        End Using
        ' The lots and series now written are known to the list's context, where the lots and series screens remove them.
        For Each Lote_Item In Item.NContagem_Estoque_Itens_Lotes
            If Contexto_Lista.Entry(Lote_Item).State = Data.Entity.EntityState.Detached Then Contexto_Lista.Set(Of Contagem_Estoque_Itens_Lotes)().Attach(Lote_Item)
        Next
        For Each Serie_Item In Item.NContagem_Estoque_Itens_Series
            If Contexto_Lista.Entry(Serie_Item).State = Data.Entity.EntityState.Detached Then Contexto_Lista.Set(Of Contagem_Estoque_Itens_Series)().Attach(Serie_Item)
        Next
        Item.Envia_Propriedade_Alterada("Qtde_Digitada")
        Item.Envia_Propriedade_Alterada("Diferenca")
    End Sub

    ''' <summary>Shows the first picture of the item's product.</summary>
    Public Sub Pesquisa_Foto_Produto_Atual(Item As View_Contagem_Estoque_Itens)
        Dim Ordem = If(Item Is Nothing, 0, Item.Ordem_Prod_Serv.GetValueOrDefault())
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Foto_Produto_Atual = Contexto.Set(Of Prod_Serv_Fotos)().Where(Function(F) F.Ordem_Prod_Serv = Ordem).OrderBy(Function(F) F.Posicao).Select(Function(F) F.Foto).FirstOrDefault()
        End Using
    End Sub

    Private Shared Sub Na_Tela(Despachante As Dispatcher, Acao As Action)
        If Despachante Is Nothing OrElse Despachante.CheckAccess() Then Acao() Else Despachante.Invoke(Acao)
    End Sub

End Class
