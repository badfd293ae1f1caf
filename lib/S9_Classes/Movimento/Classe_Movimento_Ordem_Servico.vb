Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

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

    ''' <summary>The name of the product being serviced: the registered product's, else the one typed (the row's, kept for products without registration).</summary>
    Public Property Nome_Prod_Serv As String
        Get
            If Linha IsNot Nothing AndAlso Linha.Ordem_Prod_Serv.HasValue AndAlso If(Controlador_Prod_Serv.Linha?.Ordem, 0) = Linha.Ordem_Prod_Serv.Value Then Return Controlador_Prod_Serv.Linha.Nome
            Return If(Linha Is Nothing, "", Linha.Nome_Prod_Serv)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Nome_Prod_Serv = value
            Envia_Propriedade_Alterada("Nome_Prod_Serv")
        End Set
    End Property

    Private _Controlador_Movimento_Ordem_Servico_Importada As Classe_Movimento_Ordem_Servico_Importada

    ''' <summary>The sales the items of the order read were imported into (read again at each use).</summary>
    Public ReadOnly Property Controlador_Movimento_Ordem_Servico_Importada As Classe_Movimento_Ordem_Servico_Importada
        Get
            If _Controlador_Movimento_Ordem_Servico_Importada Is Nothing Then _Controlador_Movimento_Ordem_Servico_Importada = New Classe_Movimento_Ordem_Servico_Importada
            _Controlador_Movimento_Ordem_Servico_Importada.Ordem_Movimento_Ordem_Servico = If(Linha Is Nothing, 0, Linha.Ordem)
            _Controlador_Movimento_Ordem_Servico_Importada.Executa_Pesquisa(_Controlador_Movimento_Ordem_Servico_Importada.Monta_Query_Pro(_Controlador_Movimento_Ordem_Servico_Importada.Contexto_Lista), 1, True, True)
            Return _Controlador_Movimento_Ordem_Servico_Importada
        End Get
    End Property

    Private _Valor_Credito_Gerado_Movimento As Decimal

    ''' <summary>The value of the customer's credit (deposit) tied to the order (Ordem_Credito_Cli_For), as Preencher_Valor_Credito_Gerado_Movimento read it.</summary>
    Public ReadOnly Property Valor_Credito_Gerado_Movimento As Decimal
        Get
            Return _Valor_Credito_Gerado_Movimento
        End Get
    End Property

    ''' <summary>Reads the value of the credit entry tied to the order (0 when none).</summary>
    Public Sub Preencher_Valor_Credito_Gerado_Movimento()
        Dim Ordem_Credito = If(Linha Is Nothing, 0, Linha.Ordem_Credito_Cli_For)
        _Valor_Credito_Gerado_Movimento = 0
        If Ordem_Credito <> 0 Then
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                _Valor_Credito_Gerado_Movimento = Contexto.Set(Of View_Financeiro_Credito)().Where(Function(C) C.Ordem = Ordem_Credito).Select(Function(C) C.Valor).FirstOrDefault()
            End Using
        End If
        Envia_Propriedade_Alterada("Valor_Credito_Gerado_Movimento")
    End Sub

    Private _Detalhe_Funcionario_Entrega As Detalhes_Sub_Tabela(Of Funcionarios, Movimento_Ordem_Servico)

    ''' <summary>The employee who delivered the order (Linha.Ordem_Funcionario_Entrega).</summary>
    Public ReadOnly Property Detalhe_Funcionario_Entrega As Detalhes_Sub_Tabela(Of Funcionarios, Movimento_Ordem_Servico)
        Get
            If _Detalhe_Funcionario_Entrega Is Nothing Then
                _Detalhe_Funcionario_Entrega = New Detalhes_Sub_Tabela(Of Funcionarios, Movimento_Ordem_Servico)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
                AddHandler _Detalhe_Funcionario_Entrega.Valor_SalvarChanged,
                    Sub()
                        Dim Valor = _Detalhe_Funcionario_Entrega.Valor_Salvar
                        If Linha IsNot Nothing Then Linha.Ordem_Funcionario_Entrega = If(Valor Is Nothing OrElse Not IsNumeric(Valor), 0, CInt(Valor))
                    End Sub
            End If
            Return _Detalhe_Funcionario_Entrega
        End Get
    End Property

    ''' <summary>Writes the order's data tied to the movement given.</summary>
    ''' <summary>
    ''' Releases for billing the batch the order's delivery belongs to: the orders delivered on the same date as this
    ''' one (Entregue_Data) that are not released yet are marked Liberado_Faturar.
    ''' </summary>
    Public Sub MSSQL_Atualizar_Ordens_Liberar_Faturar()
        If Linha Is Nothing OrElse Not Linha.Entregue_Data.HasValue Then Exit Sub
        Dim Inicio = Linha.Entregue_Data.Value.Date
        Dim Fim = Inicio.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each OS In Contexto.Set(Of Movimento_Ordem_Servico)().Where(Function(O) Not O.Liberado_Faturar AndAlso O.Entregue_Data >= Inicio AndAlso O.Entregue_Data < Fim).ToList()
                OS.Liberado_Faturar = True
            Next
            Contexto.SaveChanges()
        End Using
        Linha.Liberado_Faturar = True
    End Sub

    Public Overloads Sub Gravar_Linha(Ordem_Movimento As Integer)
        Linha.Ordem_Movimento = Ordem_Movimento
        ' A new order's data takes its movement's key, by which the screens open the order.
        If Linha_Nova Then Linha.Ordem = Ordem_Movimento
        Gravar_Linha()
    End Sub

    ''' <summary>
    ''' The order's row; the fields the screens bind through this controller (the details, the product's name and code) follow it
    ''' when another row is read and when the row itself is changed.
    ''' </summary>
    Public Overrides Property Linha As Movimento_Ordem_Servico
        Get
            Return MyBase.Linha
        End Get
        Set(value As Movimento_Ordem_Servico)
            If MyBase.Linha IsNot Nothing Then RemoveHandler MyBase.Linha.PropertyChanged, AddressOf Linha_PropertyChanged
            MyBase.Linha = value
            If value IsNot Nothing Then AddHandler value.PropertyChanged, AddressOf Linha_PropertyChanged
            _Codigo_Prod_Serv = ""
            Envia_Propriedade_Alterada("Codigo_Prod_Serv")
            For i = 1 To 8
                Envia_Propriedade_Alterada("Detalhe_" & i)
            Next
            Envia_Propriedade_Alterada("Nome_Prod_Serv")
            Envia_Propriedade_Alterada("Ordem_Prod_Serv")
        End Set
    End Property

    Private Sub Linha_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName IsNot Nothing AndAlso (e.PropertyName.StartsWith("Detalhe_") OrElse e.PropertyName = "Nome_Prod_Serv") Then Envia_Propriedade_Alterada(e.PropertyName)
    End Sub

    ''' <summary>The order's detail 1 (Linha.Detalhe_1), as the screen's field edits it.</summary>
    Public Property Detalhe_1 As String
        Get
            Return If(Linha Is Nothing, "", Linha.Detalhe_1)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Detalhe_1 = value
            Envia_Propriedade_Alterada("Detalhe_1")
        End Set
    End Property

    ''' <summary>The order's detail 2 (Linha.Detalhe_2), as the screen's field edits it.</summary>
    Public Property Detalhe_2 As String
        Get
            Return If(Linha Is Nothing, "", Linha.Detalhe_2)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Detalhe_2 = value
            Envia_Propriedade_Alterada("Detalhe_2")
        End Set
    End Property

    ''' <summary>The order's detail 3 (Linha.Detalhe_3), as the screen's field edits it.</summary>
    Public Property Detalhe_3 As String
        Get
            Return If(Linha Is Nothing, "", Linha.Detalhe_3)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Detalhe_3 = value
            Envia_Propriedade_Alterada("Detalhe_3")
        End Set
    End Property

    ''' <summary>The order's detail 4 (Linha.Detalhe_4), as the screen's field edits it.</summary>
    Public Property Detalhe_4 As String
        Get
            Return If(Linha Is Nothing, "", Linha.Detalhe_4)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Detalhe_4 = value
            Envia_Propriedade_Alterada("Detalhe_4")
        End Set
    End Property

    ''' <summary>The order's detail 5 (Linha.Detalhe_5), as the screen's field edits it.</summary>
    Public Property Detalhe_5 As String
        Get
            Return If(Linha Is Nothing, "", Linha.Detalhe_5)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Detalhe_5 = value
            Envia_Propriedade_Alterada("Detalhe_5")
        End Set
    End Property

    ''' <summary>The order's detail 6 (Linha.Detalhe_6), as the screen's field edits it.</summary>
    Public Property Detalhe_6 As String
        Get
            Return If(Linha Is Nothing, "", Linha.Detalhe_6)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Detalhe_6 = value
            Envia_Propriedade_Alterada("Detalhe_6")
        End Set
    End Property

    ''' <summary>The order's detail 7 (Linha.Detalhe_7), as the screen's field edits it.</summary>
    Public Property Detalhe_7 As String
        Get
            Return If(Linha Is Nothing, "", Linha.Detalhe_7)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Detalhe_7 = value
            Envia_Propriedade_Alterada("Detalhe_7")
        End Set
    End Property

    ''' <summary>The order's detail 8 (Linha.Detalhe_8), as the screen's field edits it.</summary>
    Public Property Detalhe_8 As String
        Get
            Return If(Linha Is Nothing, "", Linha.Detalhe_8)
        End Get
        Set(value As String)
            If Linha Is Nothing Then Exit Property
            Linha.Detalhe_8 = value
            Envia_Propriedade_Alterada("Detalhe_8")
        End Set
    End Property

    ''' <summary>Reads the service order of the movement (a new one when it has none).</summary>
    Public Function Acha1_Movimento(Ordem_Movimento As Integer) As Boolean
        If Acha1(Function(O) O.Ordem_Movimento = Ordem_Movimento, Nothing, True) Then
            If Linha.Ordem_Prod_Serv.HasValue AndAlso Controlador_Prod_Serv.Acha1(Linha.Ordem_Prod_Serv.Value) Then Codigo_Prod_Serv = Controlador_Prod_Serv.Linha.Codigo
            Envia_Propriedade_Alterada("Nome_Prod_Serv")
            Mostrar_Funcionario_Entrega()
            Preencher_Valor_Credito_Gerado_Movimento()
            Return True
        End If
        Nova_Linha()
        Linha.Ordem_Movimento = Ordem_Movimento
        Mostrar_Funcionario_Entrega()
        Preencher_Valor_Credito_Gerado_Movimento()
        Return False
    End Function

    ''' <summary>The delivery employee's field shows the one the order read keeps.</summary>
    Private Sub Mostrar_Funcionario_Entrega()
        Dim Ordem_Funcionario = Linha.Ordem_Funcionario_Entrega
        If Ordem_Funcionario = 0 Then
            Detalhe_Funcionario_Entrega.Inicializar()
        Else
            Detalhe_Funcionario_Entrega.Valor_Salvar = Ordem_Funcionario
        End If
        Linha.Ordem_Funcionario_Entrega = Ordem_Funcionario
    End Sub

End Class
