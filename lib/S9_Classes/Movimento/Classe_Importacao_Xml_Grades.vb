Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The split of an XML item over the colours and sizes of a grade product: a colour is chosen (Detalhes_Cor;
''' Validar_Cor_Tamanho_Produto tells the screen), its sizes of the product are listed (Lista_Combinacao) for the
''' quantities to be typed, and Carrega_Produtos_Grade moves the sizes with a quantity into the items
''' (Lista_Produtos_Grade) until the XML's quantity is spread (Quantidade_Restante).
''' </summary>
Public Class Classe_Importacao_Xml_Grades
    Inherits BindableBase

    Public Event Validar_Cor_Tamanho_Produto()

    ''' <summary>A colour or size shown by its name.</summary>
    Public Class Item_Nome
        Public Property Ordem As Integer
        Public Property Nome As String
    End Class

    ''' <summary>One size of the colour chosen, with the quantity typed.</summary>
    Public Class Item_Combinacao
        Inherits BindableBase
        Public Property Grade As View_Prod_Serv_Grade
        Public Property Cor As Item_Nome
        Public Property Tamanho As Item_Nome
        Private _Quantidade As Decimal
        Public Property Quantidade As Decimal
            Get
                Return _Quantidade
            End Get
            Set(value As Decimal)
                SetProperty(_Quantidade, value)
            End Set
        End Property
    End Class

    Private ReadOnly _Classe As Classe_View_Movimento_Prod_Serv_Importacao_Xml
    Private ReadOnly _Prod_Serv As Prod_Serv

    Public Sub New(Classe As Classe_View_Movimento_Prod_Serv_Importacao_Xml, Prod_Serv As Prod_Serv)
        _Classe = Classe
        _Prod_Serv = Prod_Serv
        AddHandler Detalhes_Cor.Valor_SalvarChanged, Sub() RaiseEvent Validar_Cor_Tamanho_Produto()
        If Classe IsNot Nothing AndAlso Classe.Grades IsNot Nothing Then
            For Each Grade In Classe.Grades
                Lista_Produtos_Grade.Add(Grade)
            Next
        End If
    End Sub

    Public ReadOnly Property Detalhes_Cor As New Detalhes_Sub_Tabela(Of Cores)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Combinacao As New ObservableCollection(Of Item_Combinacao)

    Public ReadOnly Property Lista_Produtos_Grade As New ObservableCollection(Of View_Movimento_Prod_Serv)

    ''' <summary>The XML item's whole quantity (its quantity times the units of each XML unit).</summary>
    Public ReadOnly Property Quantidade_Total As Decimal
        Get
            If _Classe Is Nothing Then Return 0D
            Return _Classe.Quantidade_XML * If(_Classe.Caixa_Com <= 0, 1D, _Classe.Caixa_Com)
        End Get
    End Property

    ''' <summary>What of the XML's quantity is not in the items yet.</summary>
    Public ReadOnly Property Quantidade_Restante As Decimal
        Get
            Return Restante(Quantidade_Total, Lista_Produtos_Grade.Select(Function(G) G.Quantidade))
        End Get
    End Property

    Public Shared Function Restante(Total As Decimal, Quantidades As IEnumerable(Of Decimal)) As Decimal
        Return Math.Max(Total - Quantidades.Sum(), 0D)
    End Function

    ''' <summary>Lists the product's sizes of the colour chosen (none when the product has none of it).</summary>
    Public Sub Valida_Combinacao()
        Lista_Combinacao.Clear()
        Dim Ordem_Cor = CInt(Val(If(Detalhes_Cor.Valor_Salvar, 0)))
        If Ordem_Cor = 0 OrElse _Prod_Serv Is Nothing Then Exit Sub
        Dim Ordem_Prod_Serv As Integer? = _Prod_Serv.Ordem
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Grade In Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking().Where(Function(G) G.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso G.Ordem_Cor = Ordem_Cor).OrderBy(Function(G) G.Codigo_Tamanho).ToList()
                Lista_Combinacao.Add(New Item_Combinacao With {.Grade = Grade,
                                     .Cor = New Item_Nome With {.Ordem = Grade.Ordem_Cor, .Nome = If(Grade.Nome_Cor, Grade.Codigo_Cor)},
                                     .Tamanho = New Item_Nome With {.Ordem = Grade.Ordem_Tamanho, .Nome = If(Grade.Nome_Tamanho, Grade.Codigo_Tamanho)}})
            Next
        End Using
    End Sub

    ''' <summary>Moves the sizes with a quantity into the items (a size already there adds up) and empties the sizes.</summary>
    Public Sub Carrega_Produtos_Grade()
        For Each Combinacao In Lista_Combinacao.Where(Function(C) C.Quantidade > 0).ToList()
            Dim G = Combinacao.Grade
            Dim Existente = Lista_Produtos_Grade.FirstOrDefault(Function(I) I.Ordem_Cor = G.Ordem_Cor AndAlso I.Ordem_Tamanho = G.Ordem_Tamanho)
            If Existente IsNot Nothing Then
                Existente.Quantidade += Combinacao.Quantidade
            Else
                Lista_Produtos_Grade.Add(New View_Movimento_Prod_Serv With {
                    .Ordem_Prod_Serv = _Prod_Serv.Ordem, .Codigo = G.Codigo, .Nome = _Prod_Serv.Nome, .Tipo = _Prod_Serv.Tipo,
                    .Ordem_Cor = G.Ordem_Cor, .Ordem_Tamanho = G.Ordem_Tamanho, .Codigo_Cor = G.Codigo_Cor, .Nome_Cor = G.Nome_Cor,
                    .Codigo_Tamanho = G.Codigo_Tamanho, .Nome_Tamanho = G.Nome_Tamanho, .Quantidade = Combinacao.Quantidade})
            End If
        Next
        Lista_Combinacao.Clear()
        Atualiza_Valor_Lista()
    End Sub

    ''' <summary>Gives each item the XML's unit price (its value over the whole quantity).</summary>
    Public Sub Atualiza_Valor_Lista()
        Dim Total = Quantidade_Total
        If Total <= 0 OrElse _Classe.Item_XML Is Nothing Then
            Envia_Propriedade_Alterada("Quantidade_Restante")
            Exit Sub
        End If
        Dim Unitario = Math.Round(_Classe.Item_XML.prod.vProd / Total, 4)
        For Each Item In Lista_Produtos_Grade
            Item.Preco_Unitario = Unitario
        Next
        Envia_Propriedade_Alterada("Quantidade_Restante")
    End Sub

    Public Sub Excluir(Itens As IEnumerable(Of View_Movimento_Prod_Serv))
        For Each Item In Itens.ToList()
            Lista_Produtos_Grade.Remove(Item)
        Next
        Envia_Propriedade_Alterada("Quantidade_Restante")
    End Sub

    ''' <summary>Starts again: no colour, no sizes, no items.</summary>
    Public Sub Recomecar_Listar_Grade()
        Lista_Combinacao.Clear()
        Lista_Produtos_Grade.Clear()
        Detalhes_Cor.Inicializar()
        Envia_Propriedade_Alterada("Quantidade_Restante")
    End Sub

End Class
