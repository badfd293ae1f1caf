Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The serial numbers an item moves (Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie): Linha is the serial number being
''' entered; Gravar_Linha adds it to the item, which refuses the same serial number twice.
''' </summary>
Public Class Classe_Movimento_Item_Serie

    Private ReadOnly _Item As Movimento_Item
    Private _Linha As View_Movimento_Prod_Serv_Serie
    Private ReadOnly _Lista_Utilizados As List(Of View_Movimento_Prod_Serv_Serie)

    Public Sub New(Item As Movimento_Item)
        _Item = Item
        Dim Atual = Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie
        _Lista_Utilizados = If(TryCast(Atual, List(Of View_Movimento_Prod_Serv_Serie)), New List(Of View_Movimento_Prod_Serv_Serie)(If(Atual, New List(Of View_Movimento_Prod_Serv_Serie))))
        Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie = _Lista_Utilizados
    End Sub

    ''' <summary>The serial numbers of the item.</summary>
    Public ReadOnly Property Lista_Utilizados As List(Of View_Movimento_Prod_Serv_Serie)
        Get
            Return _Lista_Utilizados
        End Get
    End Property

    Public Property Linha As View_Movimento_Prod_Serv_Serie
        Get
            Return _Linha
        End Get
        Set(value As View_Movimento_Prod_Serv_Serie)
            _Linha = value
        End Set
    End Property

    ''' <summary>Starts a new serial number of the item's product.</summary>
    Public Sub Nova_Linha()
        _Linha = New View_Movimento_Prod_Serv_Serie With {.Ordem_Prod_Serv = If(_Item.Linha_Banco_Dados.Ordem_Prod_Serv, 0)}
    End Sub

    ''' <summary>Whether the item already has the serial number.</summary>
    Public Function Localiza(Texto As String) As Boolean
        Return _Lista_Utilizados.Any(Function(L) String.Equals(L.Serie, If(Texto, "").Trim, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Adds the serial number being entered to the item.</summary>
    Public Sub Gravar_Linha()
        If _Linha Is Nothing OrElse String.IsNullOrWhiteSpace(_Linha.Serie) Then Throw New Campo_Obrigatorio_Branco("Serie")
        If _Lista_Utilizados.Contains(_Linha) Then Exit Sub
        If Localiza(_Linha.Serie) Then Throw New Campo_Incorreto("Serie", "O item já possui a série " & _Linha.Serie & ".")
        _Linha.Ordem_Movimento = _Item.Linha_Banco_Dados.Ordem_Movimento
        _Lista_Utilizados.Add(_Linha)
    End Sub

    Public Sub Apagar_Serie(Linha As View_Movimento_Prod_Serv_Serie)
        _Lista_Utilizados.Remove(Linha)
    End Sub

    Public Sub Apagar_Lista()
        _Lista_Utilizados.Clear()
    End Sub

End Class
