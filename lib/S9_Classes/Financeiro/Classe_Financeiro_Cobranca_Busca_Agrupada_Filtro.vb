Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the grouped collection search (BuscaCobrancaAgrupada): branch, customer, seller, due and issue
''' periods, description, value, kind of account, the note, coupon and sequence of the movement the accounts came
''' from, whose collections (mine, of other users), loose accounts, and how many days late at most.
''' Kept for the user by Gravar_Lista; Limpar_Propriedades goes back to no filter.
''' </summary>
Public Class Classe_Financeiro_Cobranca_Busca_Agrupada_Filtro
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), Ordem_De(Ambiente.Usuario_Atual.Instancia), "Busca_Cobranca_Agrupada", "", True)
        Ligar(Detalhe_Filial, "Ordem_Filial")
        Ligar(Detalhe_Cliente, "Ordem_Cli_For")
        Ligar(Detalhe_Vendedor, "Ordem_Vendedor")
    End Sub

    ''' <summary>The detail starts at the key kept under Campo and keeps it when it changes.</summary>
    Private Sub Ligar(Detalhe As Detalhes_Sub_Tabela, Campo As String)
        If Valor_Campo_Tipado(Campo, 0) <> 0 Then Detalhe.Valor_Salvar = Valor_Campo_Tipado(Campo, 0)
        AddHandler Detalhe.Valor_SalvarChanged, Sub() Valor_Campo(Campo) = Ordem(Detalhe)
    End Sub

    Friend Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    Private Function Data(Campo As String) As Date?
        Dim Valor = Valor_Campo(Campo)
        Dim Lida As Date
        If Valor Is Nothing OrElse Not Date.TryParse(CStr(Valor), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Lida) Then Return Nothing
        Return Lida.Date
    End Function

    Private Sub Data(Campo As String, Valor As Date?)
        Valor_Campo(Campo) = If(Valor.HasValue, Valor.Value.ToString("yyyy-MM-dd"), Nothing)
        Envia_Propriedade_Alterada(Campo)
    End Sub

    Public Property Venc_Inicio As Date?
        Get
            Return Data("Venc_Inicio")
        End Get
        Set(value As Date?)
            Data("Venc_Inicio", value)
        End Set
    End Property

    Public Property Venc_Ate As Date?
        Get
            Return Data("Venc_Ate")
        End Get
        Set(value As Date?)
            Data("Venc_Ate", value)
        End Set
    End Property

    Public Property Emissao_Inicio As Date?
        Get
            Return Data("Emissao_Inicio")
        End Get
        Set(value As Date?)
            Data("Emissao_Inicio", value)
        End Set
    End Property

    Public Property Emissao_Ate As Date?
        Get
            Return Data("Emissao_Ate")
        End Get
        Set(value As Date?)
            Data("Emissao_Ate", value)
        End Set
    End Property

    Public Property Descricao As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(If(value, ""))
            Envia_Propriedade_Alterada("Descricao")
        End Set
    End Property

    Public Property Nosso_Numero As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(If(value, ""))
            Envia_Propriedade_Alterada("Nosso_Numero")
        End Set
    End Property

    ''' <summary>The value the accounts are compared with (by Valor_Opcao; 0: any).</summary>
    Public Property Valor As Decimal
        Get
            Return Ler(0D)
        End Get
        Set(value As Decimal)
            Gravar(value)
            Envia_Propriedade_Alterada("Valor")
        End Set
    End Property

    ''' <summary>The accounts whose collection is in charge of the user (or of nobody yet).</summary>
    Public Property Mostrar_Minhas As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
            Envia_Propriedade_Alterada("Mostrar_Minhas")
        End Set
    End Property

    ''' <summary>The accounts whose collection is in charge of other users.</summary>
    Public Property Mostrar_Outros_Usuarios As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
            Envia_Propriedade_Alterada("Mostrar_Outros_Usuarios")
        End Set
    End Property

    ''' <summary>Only accounts at most Quantidade_Dias days late.</summary>
    Public Property Limitar_Dias As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
            Envia_Propriedade_Alterada("Limitar_Dias")
        End Set
    End Property

    Public Property Quantidade_Dias As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
            Envia_Propriedade_Alterada("Quantidade_Dias")
        End Set
    End Property

    ''' <summary>How the accounts' value is compared with Valor (at least Valor when never chosen).</summary>
    Public Property Valor_Opcao As Classe_Financeiro_Busca_Lancamentos_Bancarios.Opcoes_Valor
        Get
            Return CType(Ler(CInt(Classe_Financeiro_Busca_Lancamentos_Bancarios.Opcoes_Valor.Maior_Ou_Igual)), Classe_Financeiro_Busca_Lancamentos_Bancarios.Opcoes_Valor)
        End Get
        Set(value As Classe_Financeiro_Busca_Lancamentos_Bancarios.Opcoes_Valor)
            Gravar(CInt(value))
            Envia_Propriedade_Alterada("Valor_Opcao")
        End Set
    End Property

    ''' <summary>The kind of the accounts (Nothing: any).</summary>
    Public Property Tipo_Cobranca As Tipos_Conta?
        Get
            Dim Codigo = Ler(-1)
            Return If(Codigo < 0, Nothing, CType(Codigo, Tipos_Conta?))
        End Get
        Set(value As Tipos_Conta?)
            Gravar(If(value.HasValue, CInt(value.Value), -1))
            Envia_Propriedade_Alterada("Tipo_Cobranca")
        End Set
    End Property

    ''' <summary>The number of the note of the movement the accounts came from ("": any).</summary>
    Public Property Nota As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(If(value, ""))
            Envia_Propriedade_Alterada("Nota")
        End Set
    End Property

    ''' <summary>The number of the fiscal coupon of the movement the accounts came from ("": any).</summary>
    Public Property Cupom As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(If(value, ""))
            Envia_Propriedade_Alterada("Cupom")
        End Set
    End Property

    ''' <summary>The sequence of the movement the accounts came from ("": any).</summary>
    Public Property Sequencia As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(If(value, ""))
            Envia_Propriedade_Alterada("Sequencia")
        End Set
    End Property

    ''' <summary>The accounts launched on their own, not by the settlement of a movement.</summary>
    Public Property Mostrar_Avulsas As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
            Envia_Propriedade_Alterada("Mostrar_Avulsas")
        End Set
    End Property

    ''' <summary>Back to no filter.</summary>
    Public Sub Limpar_Propriedades()
        Venc_Inicio = Nothing : Venc_Ate = Nothing : Emissao_Inicio = Nothing : Emissao_Ate = Nothing
        Descricao = "" : Nosso_Numero = "" : Valor = 0 : Valor_Opcao = Classe_Financeiro_Busca_Lancamentos_Bancarios.Opcoes_Valor.Maior_Ou_Igual
        Tipo_Cobranca = Nothing : Nota = "" : Cupom = "" : Sequencia = "" : Mostrar_Avulsas = True
        Mostrar_Minhas = True : Mostrar_Outros_Usuarios = True : Limitar_Dias = False : Quantidade_Dias = 0
        Detalhe_Filial.Inicializar() : Detalhe_Cliente.Inicializar() : Detalhe_Vendedor.Inicializar()
        Valor_Campo("Ordem_Filial") = 0 : Valor_Campo("Ordem_Cli_For") = 0 : Valor_Campo("Ordem_Vendedor") = 0
    End Sub

End Class
