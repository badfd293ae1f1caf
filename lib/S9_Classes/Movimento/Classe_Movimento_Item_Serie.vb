Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The serial numbers an item moves (Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie): Linha is the serial number being
''' entered; Gravar_Linha adds it to the item (Lista), which refuses the same serial number twice. Lista_Utilizados holds
''' apart the serial numbers the movement's other items use, which the screens gather as they open the item's serial numbers.
''' </summary>
Public Class Classe_Movimento_Item_Serie
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private ReadOnly _Item As Movimento_Item
    Private _Linha As View_Movimento_Prod_Serv_Serie
    Private ReadOnly _Lista As List(Of View_Movimento_Prod_Serv_Serie)
    Private ReadOnly _Lista_Utilizados As New List(Of View_Movimento_Prod_Serv_Serie)

    Public Sub New(Item As Movimento_Item)
        _Item = Item
        Dim Atual = Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie
        _Lista = If(TryCast(Atual, List(Of View_Movimento_Prod_Serv_Serie)), New List(Of View_Movimento_Prod_Serv_Serie)(If(Atual, New List(Of View_Movimento_Prod_Serv_Serie))))
        Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie = _Lista
        Nova_Linha()
    End Sub

    ''' <summary>The serial numbers of the item.</summary>
    Public ReadOnly Property Lista As List(Of View_Movimento_Prod_Serv_Serie)
        Get
            Return _Lista
        End Get
    End Property

    ''' <summary>The serial numbers the movement's other items use.</summary>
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
            SetProperty(_Linha, value)
        End Set
    End Property

    ''' <summary>Starts a new serial number of the item's product.</summary>
    Public Sub Nova_Linha()
        Linha = New View_Movimento_Prod_Serv_Serie With {.Ordem_Prod_Serv = If(_Item.Linha_Banco_Dados.Ordem_Prod_Serv, 0)}
    End Sub

    ''' <summary>Whether the item already has the serial number.</summary>
    Public Function Localiza(Texto As String) As Boolean
        Return _Lista.Any(Function(L) String.Equals(L.Serie, If(Texto, "").Trim, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Set by the exit panels when the serial number must be one of the product's available ones
    ''' (Gravar_Linha then refuses a serial number Localiza did not find).
    ''' </summary>
    Public Property Verificar_Configuracao As Boolean

    ''' <summary>The line Localiza found among the product's serial numbers on an exit, and did not take (refused by Gravar_Linha on every exit panel).</summary>
    Private _Indisponivel As View_Movimento_Prod_Serv_Serie

    ''' <summary>
    ''' Makes the typed text the serial number being entered and looks it up among the product's serial
    ''' numbers: an entry brings in one the product does not have yet; an exit takes one the product has
    ''' available in the stock of the current branch, as the serial search lists them (View_Prod_Serv_Series: effected
    ''' movements only); its key is kept. True when the serial number fits.
    ''' </summary>
    Public Function Localiza(Texto As String, Tela_Entrada As Boolean) As Boolean
        Dim Serie = If(Texto, "").Trim
        If _Linha Is Nothing Then Nova_Linha()
        _Linha.Serie = Serie
        _Linha.Ordem_Prod_Serv_Serie = 0
        _Indisponivel = Nothing
        If Serie = "" Then Return False
        Dim Ordem_Prod_Serv As Integer? = _Item.Linha_Banco_Dados.Ordem_Prod_Serv
        Dim Existente As Prod_Serv_Serie
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Existente = Contexto.Set(Of Prod_Serv_Serie)().FirstOrDefault(Function(S) S.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso S.Serie = Serie)
            If Existente IsNot Nothing AndAlso Not Tela_Entrada Then _Indisponivel = _Linha
            Dim Ordem_Serie = If(Existente Is Nothing, 0, Existente.Ordem), Filial = CInt(S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)
            If Not Tela_Entrada AndAlso Ordem_Serie <> 0 AndAlso Not Contexto.Set(Of View_Prod_Serv_Series)().Where(Function(V) V.Ordem = Ordem_Serie AndAlso V.Ordem_Filial = Filial).Select(Function(V) V.Ordem).ToList().Any() Then Existente = Nothing
        End Using
        Return Serie_Serve(Existente, Tela_Entrada)
    End Function

    ''' <summary>Whether a serial number found (or Nothing) fits an entry or an exit; an exit keeps its key.</summary>
    Public Function Serie_Serve(Existente As Prod_Serv_Serie, Tela_Entrada As Boolean) As Boolean
        If Tela_Entrada Then Return Existente Is Nothing
        If Existente Is Nothing OrElse Not Existente.Disponivel Then Return False
        If _Linha IsNot Nothing Then _Linha.Ordem_Prod_Serv_Serie = Existente.Ordem
        Return True
    End Function

    ''' <summary>Adds the serial number being entered to the item and starts the next one.</summary>
    Public Sub Gravar_Linha()
        If _Linha Is Nothing OrElse String.IsNullOrWhiteSpace(_Linha.Serie) Then Throw New Campo_Obrigatorio_Branco("Serie")
        If _Lista.Contains(_Linha) Then Exit Sub
        If Localiza(_Linha.Serie) Then Throw New Campo_Incorreto("Série", "O item já possui a série " & _Linha.Serie & ".")
        If (Verificar_Configuracao OrElse _Linha Is _Indisponivel) AndAlso _Linha.Ordem_Prod_Serv_Serie = 0 Then Throw New Campo_Incorreto("Série", "A série " & _Linha.Serie & " não está disponível para este produto.")
        _Linha.Ordem_Movimento = _Item.Linha_Banco_Dados.Ordem_Movimento
        _Lista.Add(_Linha)
        Nova_Linha()
    End Sub

    Public Sub Apagar_Serie(Linha As View_Movimento_Prod_Serv_Serie)
        _Lista.Remove(Linha)
    End Sub

    Public Sub Apagar_Lista()
        _Lista.Clear()
    End Sub

End Class
