Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filter of the documents search: what the documents are attached to (set by the screen that opens them) and
''' the area and kinds of document, which each user keeps per branch (Configuracoes_Filtros of the screen
''' "Documentos"; no kind marked lists them all).
''' </summary>
Public Class Classe_Documentos_Filtros
    Inherits Classe_Configuracoes_Filtros

    Private Shared ReadOnly Tipos As String() = {"Carta", "E-mail", "Fax", "Folder", "Outros", "Propaganda", "Site"}

    ''' <summary>Carregar False: the user's kept filter is not read (a register that lists one record's documents).</summary>
    Public Sub New(Optional Carregar As Boolean = True)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_Filial_Atual(), Ordem_Usuario_Atual(), "Documentos", "", Carregar)
        Dim Area = CInt(Val(If(Valor_Campo("Ordem_Area", 0), 0)))
        If Area <> 0 Then Detalhe_Area.Valor_Salvar = Area
        AddHandler Detalhe_Area.Valor_SalvarChanged, Sub()
                                                         Valor_Campo("Ordem_Area") = Ordem_Area.ToString()
                                                         Envia_Propriedade_Alterada("Busca_Area_Doc")
                                                         Envia_Propriedade_Alterada("Resposta_Busca_Area_Doc")
                                                     End Sub
    End Sub

    ''' <summary>The customer / supplier or movement whose documents are listed (0: any).</summary>
    Public Property Ordem_Cli_For As Integer
    Public Property Ordem_Movimento As Integer
    ''' <summary>The product whose documents are listed (0: any).</summary>
    Public Property Ordem_Prod_Serv As Integer

    Public ReadOnly Property Detalhe_Area As New Detalhes_Sub_Tabela(Of Documentos_Areas)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Ordem_Area As Integer
        Get
            Return CInt(Val(If(Detalhe_Area.Valor_Salvar, 0)))
        End Get
    End Property

    ''' <summary>The code of the area typed, and its name.</summary>
    Public Property Busca_Area_Doc As String
        Get
            Return If(Detalhe_Area.Valor_Chave Is Nothing, "", Detalhe_Area.Valor_Chave.ToString())
        End Get
        Set(value As String)
            Detalhe_Area.Valor_Chave = value
        End Set
    End Property

    Public ReadOnly Property Resposta_Busca_Area_Doc As String
        Get
            Return If(Detalhe_Area.Valor_Detalhe Is Nothing, "", Detalhe_Area.Valor_Detalhe.ToString())
        End Get
    End Property

    Public Property Tipo_Carta As Boolean
        Get
            Return Marcado("Carta")
        End Get
        Set(value As Boolean)
            Marcar("Carta", value)
        End Set
    End Property

    Public Property Tipo_Email As Boolean
        Get
            Return Marcado("E-mail")
        End Get
        Set(value As Boolean)
            Marcar("E-mail", value)
        End Set
    End Property

    Public Property Tipo_Fax As Boolean
        Get
            Return Marcado("Fax")
        End Get
        Set(value As Boolean)
            Marcar("Fax", value)
        End Set
    End Property

    Public Property Tipo_Folder As Boolean
        Get
            Return Marcado("Folder")
        End Get
        Set(value As Boolean)
            Marcar("Folder", value)
        End Set
    End Property

    Public Property Tipo_Outros As Boolean
        Get
            Return Marcado("Outros")
        End Get
        Set(value As Boolean)
            Marcar("Outros", value)
        End Set
    End Property

    Public Property Tipo_Propaganda As Boolean
        Get
            Return Marcado("Propaganda")
        End Get
        Set(value As Boolean)
            Marcar("Propaganda", value)
        End Set
    End Property

    Public Property Tipo_Site As Boolean
        Get
            Return Marcado("Site")
        End Get
        Set(value As Boolean)
            Marcar("Site", value)
        End Set
    End Property

    ''' <summary>The employee whose documents are listed (none: every employee's).</summary>
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")

    Public ReadOnly Property Ordem_Funcionario As Integer
        Get
            Return CInt(Val(If(Detalhe_Funcionario.Valor_Salvar, 0)))
        End Get
    End Property

    Private _Tipo_Vencidas As Boolean
    ''' <summary>Only the documents whose review date (Data_Alterar) has passed; otherwise all (Tipo_Todas).</summary>
    Public Property Tipo_Vencidas As Boolean
        Get
            Return _Tipo_Vencidas
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Vencidas, value)
            Envia_Propriedade_Alterada("Tipo_Todas")
        End Set
    End Property

    Public Property Tipo_Todas As Boolean
        Get
            Return Not _Tipo_Vencidas
        End Get
        Set(value As Boolean)
            Tipo_Vencidas = Not value
        End Set
    End Property

    ''' <summary>The kinds of document marked (none: all).</summary>
    Public Function Tipos_Marcados() As List(Of String)
        Return Tipos.Where(Function(T) Marcado(T)).ToList()
    End Function

    Private Function Marcado(Tipo As String) As Boolean
        Return CStr(If(Valor_Campo("Tipo_" & Tipo, "N"), "N")) = "S"
    End Function

    Private Sub Marcar(Tipo As String, Valor As Boolean)
        Valor_Campo("Tipo_" & Tipo) = If(Valor, "S", "N")
        Envia_Propriedade_Alterada("Tipo_" & Tipo.Replace("-", ""))
    End Sub

    ''' <summary>Clears the area and the kinds (the attachment stays).</summary>
    Public Sub Limpar_Propriedades()
        Detalhe_Area.Valor_Salvar = Nothing
        For Each Tipo In Tipos
            Marcar(Tipo, False)
        Next
    End Sub

End Class
