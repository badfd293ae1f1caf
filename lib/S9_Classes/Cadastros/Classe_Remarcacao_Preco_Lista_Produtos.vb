Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The review of a price re-marking, one rule at a time (Indice): the products of the re-marking's filters with their
''' price in the rule's origin list, their current price in the destination list and the new price the rule gives.
''' Gravar_Lista_Produtos writes the new prices of the products left marked (Remarcar); Remarcar_Precos(True) goes on to
''' the next rule; past the last one the rules list is emptied.
''' </summary>
Public Class Classe_Remarcacao_Preco_Lista_Produtos
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private ReadOnly _Remarcacao As Classe_Remarcacao_Preco
    Private _Indice As Integer
    Private _Tabela_Origem As String = ""
    Private _Tabela_Destino As String = ""
    Private _Item_Produto_Selecionado As View_Prod_Serv_Remarcacao_Precos

    ''' <summary>The rules of the re-marking, with the names of their lists, read when the review starts.</summary>
    Public ReadOnly Property Lista_Regras As New List(Of View_Remarcacao_Precos_Regras)

    Public ReadOnly Property Lista_Produtos As New ObservableCollection(Of View_Prod_Serv_Remarcacao_Precos)

    Public Sub New(Remarcacao As Classe_Remarcacao_Preco)
        _Remarcacao = Remarcacao
        If Remarcacao.Linha IsNot Nothing AndAlso Remarcacao.Linha.Ordem <> 0 Then
            Remarcacao.Controlador_Regras.Pesquisar(Remarcacao.Linha.Ordem)
            Lista_Regras.AddRange(Remarcacao.Controlador_Regras.Lista.Cast(Of View_Remarcacao_Precos_Regras)())
        End If
    End Sub

    ''' <summary>The rule under review (its position in Lista_Regras).</summary>
    Public Property Indice As Integer
        Get
            Return _Indice
        End Get
        Set(value As Integer)
            SetProperty(_Indice, value)
        End Set
    End Property

    Public Property Tabela_Origem As String
        Get
            Return _Tabela_Origem
        End Get
        Set(value As String)
            SetProperty(_Tabela_Origem, value)
        End Set
    End Property

    Public Property Tabela_Destino As String
        Get
            Return _Tabela_Destino
        End Get
        Set(value As String)
            SetProperty(_Tabela_Destino, value)
        End Set
    End Property

    Public Property Item_Produto_Selecionado As View_Prod_Serv_Remarcacao_Precos
        Get
            Return _Item_Produto_Selecionado
        End Get
        Set(value As View_Prod_Serv_Remarcacao_Precos)
            SetProperty(_Item_Produto_Selecionado, value)
        End Set
    End Property

    ''' <summary>Lists the products of the current rule (Proximo: of the next rule; past the last, the review ends).</summary>
    Public Sub Remarcar_Precos(Proximo As Boolean)
        If Proximo Then Indice += 1
        Lista_Produtos.Clear()
        If Indice >= Lista_Regras.Count Then
            Lista_Regras.Clear()
            Indice = 0
            Tabela_Origem = ""
            Tabela_Destino = ""
            Exit Sub
        End If
        Dim Regra = Lista_Regras(Indice)
        Tabela_Origem = Regra.Nome_Tabela_Origem
        Tabela_Destino = Regra.Nome_Tabela_Destino
        For Each Item In Montar_Produtos(Regra)
            Lista_Produtos.Add(Item)
        Next
    End Sub

    ''' <summary>The products filtered that have a price in the rule's origin list, with their prices.</summary>
    Private Function Montar_Produtos(Regra As View_Remarcacao_Precos_Regras) As List(Of View_Prod_Serv_Remarcacao_Precos)
        Using Contexto = S9DbContext.Conectar(_Remarcacao.Conexao, _Remarcacao.Caminho_ArqID)
            Dim Produtos = _Remarcacao.Produtos_Filtrados(Contexto).Select(Function(P) New With {P.Ordem, P.Codigo, P.Nome}).ToList()
            Dim Origem = Regra.Ordem_Tabela_Origem, Destino = Regra.Ordem_Tabela_Destino
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(P) P.Ordem_Tabela_Preco = Origem OrElse P.Ordem_Tabela_Preco = Destino).ToList()
            Dim Da_Origem = Precos.Where(Function(P) P.Ordem_Tabela_Preco = Origem).GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
            Dim Do_Destino = Precos.Where(Function(P) P.Ordem_Tabela_Preco = Destino).GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
            Dim Itens As New List(Of View_Prod_Serv_Remarcacao_Precos)
            For Each P In Produtos
                Dim Preco_Origem As Decimal
                If Not Da_Origem.TryGetValue(P.Ordem, Preco_Origem) Then Continue For
                Dim Preco_Atual As Decimal = 0
                Do_Destino.TryGetValue(P.Ordem, Preco_Atual)
                Itens.Add(New View_Prod_Serv_Remarcacao_Precos With {.Ordem = P.Ordem, .Codigo_Prod_Serv = P.Codigo, .Nome_Prod_Serv = P.Nome, .Remarcar = True,
                          .Preco_Origem = Preco_Origem, .Preco_Atual = Preco_Atual, .Preco_Novo = Classe_Remarcacao_Preco_Regra.Calcular_Preco(Regra, Preco_Origem)})
            Next
            Return Itens
        End Using
    End Function

    ''' <summary>
    ''' Writes the new prices of the products left marked into the rule's destination list; returns how many. Their
    ''' Preco_Atual stays the price before, which the export offered after the save (Gravar_XML) backs up.
    ''' </summary>
    Public Function Gravar_Lista_Produtos() As Integer
        If Indice >= Lista_Regras.Count Then Return 0
        Dim Destino = Lista_Regras(Indice).Ordem_Tabela_Destino
        Dim Marcados = Lista_Produtos.Where(Function(P) P.Remarcar).ToList()
        If Marcados.Count = 0 Then Return 0
        Dim Ordens = Marcados.Select(Function(P) P.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(_Remarcacao.Conexao, _Remarcacao.Caminho_ArqID, False)
            Dim Existentes = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Tabela_Preco = Destino AndAlso Ordens.Contains(P.Ordem_Prod_Serv)).ToList()
            For Each Item In Marcados
                Dim Linha_Preco = Existentes.FirstOrDefault(Function(P) P.Ordem_Prod_Serv = Item.Ordem)
                If Linha_Preco Is Nothing Then
                    Linha_Preco = New Prod_Serv_Precos With {.Ordem_Prod_Serv = Item.Ordem, .Ordem_Tabela_Preco = Destino}
                    Contexto.Set(Of Prod_Serv_Precos)().Add(Linha_Preco)
                End If
                Linha_Preco.Preco = Item.Preco_Novo
            Next
            Contexto.SaveChanges()
        End Using
        Return Marcados.Count
    End Function

    ''' <summary>
    ''' Writes the current prices of the destination list of the products listed, before they change, to an XML file in
    ''' the folder Pasta (Remarcacao_Precos_yyyyMMdd_HHmmss.xml); returns the file's path.
    ''' </summary>
    Public Function Gravar_XML(Pasta As String) As String
        If String.IsNullOrWhiteSpace(Pasta) Then Throw New InvalidOperationException("Informe nas configurações a pasta onde os arquivos XML são gravados.")
        Directory.CreateDirectory(Pasta)
        Dim Regra = If(Indice < Lista_Regras.Count, Lista_Regras(Indice), Nothing)
        Dim Documento As New XDocument(New XElement("Remarcacao_Precos",
            New XAttribute("Data", Now.ToString("s")),
            New XAttribute("Ordem_Tabela_Preco", If(Regra Is Nothing, 0, Regra.Ordem_Tabela_Destino)),
            New XAttribute("Tabela_Descricao", Tabela_Destino),
            Lista_Produtos.Select(Function(P) New XElement("Produto",
                New XAttribute("Ordem", P.Ordem), New XAttribute("Codigo", If(P.Codigo_Prod_Serv, "")), New XAttribute("Nome", If(P.Nome_Prod_Serv, "")),
                New XAttribute("Preco", P.Preco_Atual.ToString(Globalization.CultureInfo.InvariantCulture))))))
        Dim Arquivo = Path.Combine(Pasta, "Remarcacao_Precos_" & Now.ToString("yyyyMMdd_HHmmss") & ".xml")
        Documento.Save(Arquivo)
        Return Arquivo
    End Function

End Class
