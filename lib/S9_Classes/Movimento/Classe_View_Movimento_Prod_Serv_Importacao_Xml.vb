Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports S9_Classe_Dados

''' <summary>
''' A row of the NF-e import: a product of the XML (Codigo, Nome, unit, quantity and values of its
''' item, Item_XML) and the product of the register paired with it (Selecionado, chosen among the
''' items tried on the row, Lista), or, for a grade product, the grades its quantity goes to
''' (Grades). Codigo_Original is the XML product's code the row pairs.
''' </summary>
Public Class Classe_View_Movimento_Prod_Serv_Importacao_Xml
    Implements INotifyPropertyChanged

    Private _Selecionado As Movimento_Item_Importacao_XML = New Movimento_Item_Importacao_XML
    Private _Grades As New ObservableCollection(Of View_Movimento_Prod_Serv)
    Private ReadOnly _Lista As New ObservableCollection(Of Movimento_Item_Importacao_XML)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub Avisar(Nome As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome))
    End Sub

    ''' <summary>The XML's item the row stands for.</summary>
    Public Property Item_XML As nfeProc.Tdet

    ''' <summary>The XML product's code the row pairs.</summary>
    Public Property Codigo_Original As String = ""

    ''' <summary>The XML product's code, name and unit.</summary>
    Public Property Codigo As String = ""
    Public Property Nome As String = ""
    Public Property Nome_Unidade_Venda As String = ""

    ''' <summary>The XML product's code, as its column shows it.</summary>
    Public ReadOnly Property ProdutoXML As String
        Get
            Return Codigo
        End Get
    End Property

    ''' <summary>The XML's quantity of the product.</summary>
    Public Property Quantidade_XML As Decimal

    ''' <summary>Units in each XML unit (a box with 12 ...): the entry's quantity is the XML's times this.</summary>
    Public Property Caixa_Com As Decimal = 1

    Public Property Selecionado As Movimento_Item_Importacao_XML
        Get
            Return _Selecionado
        End Get
        Set(value As Movimento_Item_Importacao_XML)
            _Selecionado = value
            Avisar("Selecionado")
        End Set
    End Property

    Public Property Grades As ObservableCollection(Of View_Movimento_Prod_Serv)
        Get
            Return _Grades
        End Get
        Set(value As ObservableCollection(Of View_Movimento_Prod_Serv))
            _Grades = value
            Avisar("Grades")
        End Set
    End Property

    ''' <summary>The items tried on the row.</summary>
    Public ReadOnly Property Lista As ObservableCollection(Of Movimento_Item_Importacao_XML)
        Get
            Return _Lista
        End Get
    End Property

    ''' <summary>
    ''' Selects the item of the row of the same product, colour, size and edition as the one given,
    ''' or adds the one given to the row and selects it.
    ''' </summary>
    Public Sub Adiciona_Ou_Seleciona_Novo_Item(Item As Movimento_Item_Importacao_XML)
        Dim L = Item.Linha_Banco_Dados
        Dim Existente = _Lista.FirstOrDefault(Function(I) Mesmo_Produto(I.Linha_Banco_Dados, L))
        If Existente Is Nothing Then
            _Lista.Add(Item)
            Existente = Item
        End If
        Selecionado = Existente
    End Sub

    Private Shared Function Mesmo_Produto(A As View_Movimento_Prod_Serv, B As View_Movimento_Prod_Serv) As Boolean
        Return If(A.Ordem_Prod_Serv, 0) = If(B.Ordem_Prod_Serv, 0) AndAlso A.Ordem_Cor = B.Ordem_Cor AndAlso
               A.Ordem_Tamanho = B.Ordem_Tamanho AndAlso A.Ordem_Edicao = B.Ordem_Edicao
    End Function

    ''' <summary>Selects the item last added to the row (a new empty one when there is none).</summary>
    Public Sub Seta_Selecionado_Ultimo_Adicionado()
        Selecionado = If(_Lista.LastOrDefault(), New Movimento_Item_Importacao_XML)
    End Sub

    ''' <summary>Selects the row's item of the position given, or its first (a new empty one when there is none).</summary>
    Public Sub Seta_Selecionado_Item_Numero_Ou_Primeiro(Numero As Integer)
        If Numero >= 0 AndAlso Numero < _Lista.Count Then
            Selecionado = _Lista(Numero)
        Else
            Selecionado = If(_Lista.FirstOrDefault(), New Movimento_Item_Importacao_XML)
        End If
    End Sub

End Class
