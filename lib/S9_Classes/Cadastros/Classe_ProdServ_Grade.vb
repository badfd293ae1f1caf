Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The grid of a product sold in sizes and colours (View_Prod_Serv_Grade rows of Ordem_Prod_Serv): Lista holds its
''' items, Lista_Filtrada those the screen shows (Filtrar_Lista), Lista_Tamanhos and Lista_Cores the sizes and colours
''' searched to add (Pesquisar_Tamanho, Pesquisar_Cor), and Adiciona_Grades adds an item for each size and colour chosen.
''' Items added to or removed from Lista are written by Gravar_Lista.
''' </summary>
Public Class Classe_ProdServ_Grade
    Inherits S9Classe_Dados(Of View_Prod_Serv_Grade)

    ''' <summary>Pesquisar_Ao_Criar: the items of the product are read at once.</summary>
    Public Sub New(Ordem_Prod_Serv As Integer, Pesquisar_Ao_Criar As Boolean)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        Inicia_Lista_Editavel()
        If Pesquisar_Ao_Criar Then Pesquisar()
    End Sub

    Public Property Ordem_Prod_Serv As Integer

    Public ReadOnly Property Lista_Filtrada As New ObservableCollection(Of View_Prod_Serv_Grade)
    Public ReadOnly Property Lista_Tamanhos As New ObservableCollection(Of Tamanhos)
    Public ReadOnly Property Lista_Cores As New ObservableCollection(Of Cores)

    Private _Texto_Filtro As String = ""

    ''' <summary>Reads the items of the product, by size and colour, each with its stock at the current branch (as the F4 grade list gives it).</summary>
    Public Overrides Sub Pesquisar()
        Dim Produto As Integer? = Ordem_Prod_Serv
        Contexto_Lista = Nothing
        Inicia_Lista_Editavel()
        Dim Estoques = Classe_Movimento_Prod_Serv_Grade.Estoques_Filial(Contexto_Lista, Ordem_Prod_Serv, Ordem_Filial_Atual())
        For Each Item In Contexto_Lista.Set(Of View_Prod_Serv_Grade)().Where(Function(G) G.Ordem_Prod_Serv = Produto).
                OrderBy(Function(G) G.Codigo_Tamanho).ThenBy(Function(G) G.Codigo_Cor).ToList()
            Item.Estoque_Atual = Classe_Movimento_Prod_Serv_Grade.Estoque(Estoques, Item.Ordem_Tamanho, Item.Ordem_Cor)
            Lista.Add(Item)
        Next
        Filtrar_Lista(_Texto_Filtro)
    End Sub

    ''' <summary>Shows the items whose code, size or colour holds the text (all when blank).</summary>
    Public Sub Filtrar_Lista(Texto As String)
        _Texto_Filtro = If(Texto, "").Trim()
        Lista_Filtrada.Clear()
        For Each Item In Filtrar(Lista.Cast(Of View_Prod_Serv_Grade)(), _Texto_Filtro)
            Lista_Filtrada.Add(Item)
        Next
    End Sub

    ''' <summary>The items whose code, size or colour (code or name) holds Texto, ignoring case (all when blank).</summary>
    Public Shared Function Filtrar(Itens As IEnumerable(Of View_Prod_Serv_Grade), Texto As String) As List(Of View_Prod_Serv_Grade)
        If String.IsNullOrWhiteSpace(Texto) Then Return Itens.ToList()
        Dim Contem = Function(Valor As String) If(Valor, "").IndexOf(Texto.Trim(), StringComparison.OrdinalIgnoreCase) >= 0
        Return Itens.Where(Function(G) Contem(G.Codigo) OrElse Contem(G.Codigo_Tamanho) OrElse Contem(G.Nome_Tamanho) OrElse Contem(G.Codigo_Cor) OrElse Contem(G.Nome_Cor)).ToList()
    End Function

    ''' <summary>Lists the sizes whose code holds the text.</summary>
    Public Sub Pesquisar_Tamanho(Texto As String)
        Dim Filtro = If(Texto, "").Trim()
        Lista_Tamanhos.Clear()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Tamanho In Contexto.Set(Of Tamanhos)().AsNoTracking().Where(Function(T) Filtro = "" OrElse T.Codigo.Contains(Filtro)).OrderBy(Function(T) T.Codigo).ToList()
                Lista_Tamanhos.Add(Tamanho)
            Next
        End Using
    End Sub

    ''' <summary>Lists the colours whose code holds the text.</summary>
    Public Sub Pesquisar_Cor(Texto As String)
        Dim Filtro = If(Texto, "").Trim()
        Lista_Cores.Clear()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Cor In Contexto.Set(Of Cores)().AsNoTracking().Where(Function(C) Filtro = "" OrElse C.Codigo.Contains(Filtro)).OrderBy(Function(C) C.Codigo).ToList()
                Lista_Cores.Add(Cor)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Adds an item for each size and colour chosen that the grid lacks, and returns them; Mensagem_Erro says what was
    ''' not added (nothing chosen, or items the grid already had). The lists are changed on the screens' thread.
    ''' </summary>
    Public Function Adiciona_Grades(Tamanhos As List(Of Tamanhos), Cores As List(Of Cores), ByRef Mensagem_Erro As String) As ObservableCollection(Of View_Prod_Serv_Grade)
        Dim Existentes = Lista.Cast(Of View_Prod_Serv_Grade)().ToList()
        Dim Repetidas As New List(Of String)
        Dim Produto As Integer = Ordem_Prod_Serv, Codigo As String
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Codigo = Contexto.Set(Of Prod_Serv)().Where(Function(P) P.Ordem = Produto).Select(Function(P) P.Codigo).FirstOrDefault()
        End Using
        Dim Novas = Novas_Grades(Ordem_Prod_Serv, Codigo, Tamanhos, Cores, Existentes, Repetidas)
        Mensagem_Erro = ""
        If Tamanhos Is Nothing OrElse Cores Is Nothing OrElse Tamanhos.Count = 0 OrElse Cores.Count = 0 Then
            Mensagem_Erro = "Selecione ao menos um tamanho e uma cor."
        ElseIf Repetidas.Count > 0 Then
            Mensagem_Erro = "A grade já possui: " & String.Join(", ", Repetidas) & "."
        End If
        Dim Acrescentar = Sub()
                              For Each Item In Novas
                                  Lista.Add(Item)
                              Next
                              Filtrar_Lista(_Texto_Filtro)
                          End Sub
        Dim Aplicacao = Windows.Application.Current
        If Aplicacao Is Nothing Then Acrescentar() Else Aplicacao.Dispatcher.Invoke(Acrescentar)
        Return New ObservableCollection(Of View_Prod_Serv_Grade)(Novas)
    End Function

    ''' <summary>
    ''' The items of each size and colour that Existentes lacks, with their names and their code (the product's code Codigo_Prod_Serv,
    ''' then the last 3 characters of the size's and of the colour's code, zero-filled, as a change of the product's code writes
    ''' them); the pairs it already has go to Repetidas.
    ''' </summary>
    Public Shared Function Novas_Grades(Ordem_Prod_Serv As Integer, Codigo_Prod_Serv As String, Tamanhos As IEnumerable(Of Tamanhos), Cores As IEnumerable(Of Cores), Existentes As IEnumerable(Of View_Prod_Serv_Grade), Repetidas As List(Of String)) As List(Of View_Prod_Serv_Grade)
        Dim Novas As New List(Of View_Prod_Serv_Grade)
        If Tamanhos Is Nothing OrElse Cores Is Nothing Then Return Novas
        For Each Tamanho In Tamanhos
            For Each Cor In Cores
                Dim T = Tamanho, C = Cor
                If Existentes.Any(Function(G) G.Ordem_Tamanho = T.Ordem AndAlso G.Ordem_Cor = C.Ordem) Then
                    Repetidas.Add(Tamanho.Codigo & "/" & Cor.Codigo)
                Else
                    Novas.Add(New View_Prod_Serv_Grade With {.Ordem_Prod_Serv = Ordem_Prod_Serv, .Ordem_Tamanho = Tamanho.Ordem, .Codigo_Tamanho = Tamanho.Codigo,
                                                             .Ordem_Cor = Cor.Ordem, .Codigo_Cor = Cor.Codigo, .Nome_Tamanho = Tamanho.Nome, .Nome_Cor = Cor.Nome,
                                                             .Codigo = Codigo_Prod_Serv & Right("000" & Tamanho.Codigo, 3) & Right("000" & Cor.Codigo, 3)})
                End If
            Next
        Next
        Return Novas
    End Function

End Class
