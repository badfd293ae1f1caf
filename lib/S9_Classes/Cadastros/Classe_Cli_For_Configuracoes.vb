Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the customer/supplier register, the same for every branch and user: the
''' fields required on saving (OBRIGATORIO_*), whether a wrong CNPJ/CPF is refused, which
''' address sections show, the code range of each type of register (*_FAIXA_CODIGO_DE/ATE, 0: no
''' limit) and whether a first contact is made for a new register. Pesquisar reads them, Gravar
''' writes them.
''' </summary>
Public Class Classe_Cli_For_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Const Nome_Tela As String = "CONFIGURACOES_CLI_FOR"

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, Nome_Tela, "", True)
    End Sub

    ''' <summary>Reads the stored settings again (Campos: only these, comma separated; empty: all).</summary>
    Public Sub Pesquisar(Optional Campos As String = "")
        Cancela_Alteracoes()
        Inicia_Lista_Editavel()
        Carregar_Campos(Campos)
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>Writes the settings; a code range whose start is above its end is refused under its name, nothing written.</summary>
    Public Sub Gravar()
        Verificar_Faixa("Faixa Cliente", CLIENTE_FAIXA_CODIGO_DE, CLIENTE_FAIXA_CODIGO_ATE)
        Verificar_Faixa("Faixa Fornecedor", FORNECEDOR_FAIXA_CODIGO_DE, FORNECEDOR_FAIXA_CODIGO_ATE)
        Verificar_Faixa("Faixa Revendedor", REVENDEDOR_FAIXA_CODIGO_DE, REVENDEDOR_FAIXA_CODIGO_ATE)
        Verificar_Faixa("Faixa Comissionado", COMISSIONADO_FAIXA_CODIGO_DE, COMISSIONADO_FAIXA_CODIGO_ATE)
        Verificar_Faixa("Faixa Funcionario", FUNCIONARIO_FAIXA_CODIGO_DE, FUNCIONARIO_FAIXA_CODIGO_ATE)
        Verificar_Faixa("Faixa Outros", OUTROS_FAIXA_CODIGO_DE, OUTROS_FAIXA_CODIGO_ATE)
        Gravar_Lista_Sync()
    End Sub

    ''' <summary>Throws Campo_Incorreto (Nome) when both ends are given (0: no limit) and De is above Ate.</summary>
    Private Shared Sub Verificar_Faixa(Nome As String, De As Long, Ate As Long)
        If De > 0 AndAlso Ate > 0 AndAlso De > Ate Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto(Nome, "O código inicial da faixa (" & De & ") é maior que o final (" & Ate & ").")
        End If
    End Sub

    Public Property OBRIGATORIO_BAIRRO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_BAIRRO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_BAIRRO") = value
        End Set
    End Property

    Public Property OBRIGATORIO_CEP As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_CEP", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_CEP") = value
        End Set
    End Property

    Public Property OBRIGATORIO_CIDADE_ESTADO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_CIDADE_ESTADO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_CIDADE_ESTADO") = value
        End Set
    End Property

    Public Property OBRIGATORIO_CLASSE_CLIENTE As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_CLASSE_CLIENTE", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_CLASSE_CLIENTE") = value
        End Set
    End Property

    Public Property OBRIGATORIO_CNPJ As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_CNPJ", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_CNPJ") = value
        End Set
    End Property

    Public Property OBRIGATORIO_COMPLEMENTO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_COMPLEMENTO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_COMPLEMENTO") = value
        End Set
    End Property

    Public Property OBRIGATORIO_CPF As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_CPF", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_CPF") = value
        End Set
    End Property

    Public Property OBRIGATORIO_ENDERECO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_ENDERECO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_ENDERECO") = value
        End Set
    End Property

    Public Property OBRIGATORIO_ENDERECO_ENTREGA As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_ENDERECO_ENTREGA", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_ENDERECO_ENTREGA") = value
        End Set
    End Property

    Public Property OBRIGATORIO_FANTASIA As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_FANTASIA", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_FANTASIA") = value
        End Set
    End Property

    Public Property OBRIGATORIO_FAX As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_FAX", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_FAX") = value
        End Set
    End Property

    Public Property OBRIGATORIO_NUMERO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_NUMERO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_NUMERO") = value
        End Set
    End Property

    Public Property OBRIGATORIO_PAIS As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_PAIS", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_PAIS") = value
        End Set
    End Property

    Public Property OBRIGATORIO_RG As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_RG", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_RG") = value
        End Set
    End Property

    Public Property OBRIGATORIO_TELEFONES As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGATORIO_TELEFONES", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGATORIO_TELEFONES") = value
        End Set
    End Property

    Public Property OBRIGA_CIDADE_CADASTRADA As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_CIDADE_CADASTRADA", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_CIDADE_CADASTRADA") = value
        End Set
    End Property

    Public Property CLIENTE_PROIBE_CNPJ_ERRADO As Boolean
        Get
            Return Valor_Campo_Tipado("CLIENTE_PROIBE_CNPJ_ERRADO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("CLIENTE_PROIBE_CNPJ_ERRADO") = value
        End Set
    End Property

    Public Property CLIENTE_PROIBE_CPF_ERRADO As Boolean
        Get
            Return Valor_Campo_Tipado("CLIENTE_PROIBE_CPF_ERRADO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("CLIENTE_PROIBE_CPF_ERRADO") = value
        End Set
    End Property

    Public Property CRIAR_CONTATO_AUTOMATICO As Boolean
        Get
            Return Valor_Campo_Tipado("CRIAR_CONTATO_AUTOMATICO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("CRIAR_CONTATO_AUTOMATICO") = value
        End Set
    End Property

    Public Property MOSTRAR_CIDADE_ESTADO As Boolean
        Get
            Return Valor_Campo_Tipado("MOSTRAR_CIDADE_ESTADO", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("MOSTRAR_CIDADE_ESTADO") = value
        End Set
    End Property

    Public Property MOSTRAR_COBRANCA_ENDERECO As Boolean
        Get
            Return Valor_Campo_Tipado("MOSTRAR_COBRANCA_ENDERECO", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("MOSTRAR_COBRANCA_ENDERECO") = value
        End Set
    End Property

    Public Property MOSTRAR_ENTREGA_ENDERECO As Boolean
        Get
            Return Valor_Campo_Tipado("MOSTRAR_ENTREGA_ENDERECO", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("MOSTRAR_ENTREGA_ENDERECO") = value
        End Set
    End Property

    Public Property CLIENTE_FAIXA_CODIGO_DE As Long
        Get
            Return Valor_Campo_Tipado("CLIENTE_FAIXA_CODIGO_DE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("CLIENTE_FAIXA_CODIGO_DE") = value
        End Set
    End Property

    Public Property CLIENTE_FAIXA_CODIGO_ATE As Long
        Get
            Return Valor_Campo_Tipado("CLIENTE_FAIXA_CODIGO_ATE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("CLIENTE_FAIXA_CODIGO_ATE") = value
        End Set
    End Property

    Public Property FORNECEDOR_FAIXA_CODIGO_DE As Long
        Get
            Return Valor_Campo_Tipado("FORNECEDOR_FAIXA_CODIGO_DE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("FORNECEDOR_FAIXA_CODIGO_DE") = value
        End Set
    End Property

    Public Property FORNECEDOR_FAIXA_CODIGO_ATE As Long
        Get
            Return Valor_Campo_Tipado("FORNECEDOR_FAIXA_CODIGO_ATE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("FORNECEDOR_FAIXA_CODIGO_ATE") = value
        End Set
    End Property

    Public Property REVENDEDOR_FAIXA_CODIGO_DE As Long
        Get
            Return Valor_Campo_Tipado("REVENDEDOR_FAIXA_CODIGO_DE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("REVENDEDOR_FAIXA_CODIGO_DE") = value
        End Set
    End Property

    Public Property REVENDEDOR_FAIXA_CODIGO_ATE As Long
        Get
            Return Valor_Campo_Tipado("REVENDEDOR_FAIXA_CODIGO_ATE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("REVENDEDOR_FAIXA_CODIGO_ATE") = value
        End Set
    End Property

    Public Property OUTROS_FAIXA_CODIGO_DE As Long
        Get
            Return Valor_Campo_Tipado("OUTROS_FAIXA_CODIGO_DE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("OUTROS_FAIXA_CODIGO_DE") = value
        End Set
    End Property

    Public Property OUTROS_FAIXA_CODIGO_ATE As Long
        Get
            Return Valor_Campo_Tipado("OUTROS_FAIXA_CODIGO_ATE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("OUTROS_FAIXA_CODIGO_ATE") = value
        End Set
    End Property

    Public Property FUNCIONARIO_FAIXA_CODIGO_DE As Long
        Get
            Return Valor_Campo_Tipado("FUNCIONARIO_FAIXA_CODIGO_DE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("FUNCIONARIO_FAIXA_CODIGO_DE") = value
        End Set
    End Property

    Public Property FUNCIONARIO_FAIXA_CODIGO_ATE As Long
        Get
            Return Valor_Campo_Tipado("FUNCIONARIO_FAIXA_CODIGO_ATE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("FUNCIONARIO_FAIXA_CODIGO_ATE") = value
        End Set
    End Property

    Public Property COMISSIONADO_FAIXA_CODIGO_DE As Long
        Get
            Return Valor_Campo_Tipado("COMISSIONADO_FAIXA_CODIGO_DE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("COMISSIONADO_FAIXA_CODIGO_DE") = value
        End Set
    End Property

    Public Property COMISSIONADO_FAIXA_CODIGO_ATE As Long
        Get
            Return Valor_Campo_Tipado("COMISSIONADO_FAIXA_CODIGO_ATE", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("COMISSIONADO_FAIXA_CODIGO_ATE") = value
        End Set
    End Property

    ''' <summary>
    ''' The code range set for the type of register (Cli_For.Tipo letter); 0 to 0 when none is set.
    ''' </summary>
    Public Function Faixa_Codigo(Tipo As String) As Tuple(Of Long, Long)
        Select Case If(Tipo, "").Trim().ToUpper()
            Case "C" : Return Tuple.Create(CLIENTE_FAIXA_CODIGO_DE, CLIENTE_FAIXA_CODIGO_ATE)
            Case "F" : Return Tuple.Create(FORNECEDOR_FAIXA_CODIGO_DE, FORNECEDOR_FAIXA_CODIGO_ATE)
            Case "R" : Return Tuple.Create(REVENDEDOR_FAIXA_CODIGO_DE, REVENDEDOR_FAIXA_CODIGO_ATE)
            Case "O" : Return Tuple.Create(OUTROS_FAIXA_CODIGO_DE, OUTROS_FAIXA_CODIGO_ATE)
            Case "U" : Return Tuple.Create(FUNCIONARIO_FAIXA_CODIGO_DE, FUNCIONARIO_FAIXA_CODIGO_ATE)
            Case "S" : Return Tuple.Create(COMISSIONADO_FAIXA_CODIGO_DE, COMISSIONADO_FAIXA_CODIGO_ATE)
            Case Else : Return Tuple.Create(0L, 0L)
        End Select
    End Function

End Class
