Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The service order data of a movement (table Movimento_Ordem_Servico): the number, the product
''' being serviced (a registered one, Ordem_Prod_Serv, or only its name), the eight descriptive
''' details, delivery and closing.
''' </summary>
Public Class Classe_Movimento_Ordem_Servico
    Inherits S9Classe_Dados(Of Movimento_Ordem_Servico)

    Private _Controlador_Prod_Serv As Classe_ProdServ
    Private _Codigo_Prod_Serv As String = ""

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The service order data read and written in the context given (the caller's).</summary>
    Public Sub New(DbEntity As S9DbContext)
        MyBase.New(DbEntity)
    End Sub

    ''' <summary>The longest text each line of the order's descriptions (problems, services) takes.</summary>
    Public ReadOnly Property Tamanho_Maximo_Campos_String As Integer = 80

    Public ReadOnly Property Controlador_Prod_Serv As Classe_ProdServ
        Get
            If _Controlador_Prod_Serv Is Nothing Then _Controlador_Prod_Serv = New Classe_ProdServ
            Return _Controlador_Prod_Serv
        End Get
    End Property

    ''' <summary>The registered product being serviced (Nothing: a product without registration).</summary>
    Public Property Ordem_Prod_Serv As Integer?
        Get
            Return If(Linha Is Nothing, Nothing, Linha.Ordem_Prod_Serv)
        End Get
        Set(value As Integer?)
            If Linha Is Nothing Then Exit Property
            Linha.Ordem_Prod_Serv = If(value.HasValue AndAlso value.Value = 0, Nothing, value)
            If Linha.Ordem_Prod_Serv.HasValue AndAlso Controlador_Prod_Serv.Acha1(Linha.Ordem_Prod_Serv.Value) Then
                _Codigo_Prod_Serv = Controlador_Prod_Serv.Linha.Codigo
                Linha.Nome_Prod_Serv = Controlador_Prod_Serv.Linha.Nome
            End If
            Envia_Propriedade_Alterada("Ordem_Prod_Serv")
            Envia_Propriedade_Alterada("Codigo_Prod_Serv")
            Envia_Propriedade_Alterada("Nome_Prod_Serv")
        End Set
    End Property

    ''' <summary>The code of the product being serviced ("" or 0 clears it).</summary>
    Public Property Codigo_Prod_Serv As String
        Get
            Return _Codigo_Prod_Serv
        End Get
        Set(value As String)
            _Codigo_Prod_Serv = If(value Is Nothing OrElse value = "0", "", value)
            Envia_Propriedade_Alterada("Codigo_Prod_Serv")
        End Set
    End Property

    ''' <summary>The name of the product being serviced (typed when it has no registration).</summary>
    Public Property Nome_Prod_Serv As String
        Get
            Return If(Linha Is Nothing, "", Linha.Nome_Prod_Serv)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Nome_Prod_Serv = value
            Envia_Propriedade_Alterada("Nome_Prod_Serv")
        End Set
    End Property

    ''' <summary>Reads the service order of the movement (a new one when it has none).</summary>
    Public Function Acha1_Movimento(Ordem_Movimento As Integer) As Boolean
        If Acha1(Function(O) O.Ordem_Movimento = Ordem_Movimento, Nothing, True) Then
            _Codigo_Prod_Serv = ""
            If Linha.Ordem_Prod_Serv.HasValue AndAlso Controlador_Prod_Serv.Acha1(Linha.Ordem_Prod_Serv.Value) Then _Codigo_Prod_Serv = Controlador_Prod_Serv.Linha.Codigo
            Return True
        End If
        Nova_Linha()
        Linha.Ordem_Movimento = Ordem_Movimento
        Return False
    End Function

End Class
