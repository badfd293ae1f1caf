Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The lots an item moves (Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote): Linha is the lot being
''' entered; Gravar_Linha adds it to the item, which refuses the same lot twice. Lista_Utilizados holds apart the lots
''' the movement's other items use, which the screens gather as they open the item's lots.
''' </summary>
Public Class Classe_Movimento_Item_Lote
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private ReadOnly _Item As Movimento_Item
    Private _Linha As View_Movimento_Prod_Serv_Lote
    Private ReadOnly _Lotes As List(Of View_Movimento_Prod_Serv_Lote)
    Private ReadOnly _Lista_Utilizados As New List(Of View_Movimento_Prod_Serv_Lote)

    Public Sub New(Item As Movimento_Item)
        _Item = Item
        Dim Atual = Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote
        _Lotes = If(TryCast(Atual, List(Of View_Movimento_Prod_Serv_Lote)), New List(Of View_Movimento_Prod_Serv_Lote)(If(Atual, New List(Of View_Movimento_Prod_Serv_Lote))))
        Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote = _Lotes
        Nova_Linha()
    End Sub

    ''' <summary>The lots the movement's other items use.</summary>
    Public ReadOnly Property Lista_Utilizados As List(Of View_Movimento_Prod_Serv_Lote)
        Get
            Return _Lista_Utilizados
        End Get
    End Property

    Public Property Linha As View_Movimento_Prod_Serv_Lote
        Get
            Return _Linha
        End Get
        Set(value As View_Movimento_Prod_Serv_Lote)
            SetProperty(_Linha, value)
        End Set
    End Property

    ''' <summary>Starts a new lot of the item's product.</summary>
    Public Sub Nova_Linha()
        Linha = New View_Movimento_Prod_Serv_Lote With {.Ordem_Prod_Serv = If(_Item.Linha_Banco_Dados.Ordem_Prod_Serv, 0)}
    End Sub

    ''' <summary>Whether the item already has the lot.</summary>
    Public Function Localiza(Texto As String) As Boolean
        Return _Lotes.Any(Function(L) String.Equals(L.Lote, If(Texto, "").Trim, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Adds the lot being entered to the item and starts the next one.</summary>
    Public Sub Gravar_Linha()
        If _Linha Is Nothing OrElse String.IsNullOrWhiteSpace(_Linha.Lote) Then Throw New Campo_Obrigatorio_Branco("Lote")
        If _Lotes.Contains(_Linha) Then Exit Sub
        If Localiza(_Linha.Lote) Then Throw New Campo_Incorreto("Lote", "O item já possui o lote " & _Linha.Lote & ".")
        _Linha.Ordem_Movimento = _Item.Linha_Banco_Dados.Ordem_Movimento
        _Lotes.Add(_Linha)
        Nova_Linha()
    End Sub

    Public Sub Apagar_Lote(Linha As View_Movimento_Prod_Serv_Lote)
        _Lotes.Remove(Linha)
    End Sub

    Public Sub Apagar_Lista()
        _Lotes.Clear()
    End Sub

End Class
