Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the carriers register, the same for every branch and user: whether a CNPJ of
''' another carrier or a wrong CNPJ may be saved, and which fields a carrier must have (OBRIGA_*).
''' Gravar_Lista_Sync writes them; Cancela_Alteracoes drops the unsaved ones.
''' </summary>
Public Class Classe_Frete_Transportadora_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, "CONFIGURACOES_TRANSPORTADORAS", "", True)
    End Sub

    ''' <summary>Tells the screen that every setting may have changed (after Cancela_Alteracoes).</summary>
    Public Sub Envia_Propriedades_Alteradas()
        Envia_Propriedade_Alterada("")
    End Sub

    Public Property Permite_CNPJ_Repetido As Boolean
        Get
            Return Valor_Campo_Tipado("PERMITE_CNPJ_REPETIDO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("PERMITE_CNPJ_REPETIDO") = value
        End Set
    End Property

    Public Property Permite_CNPJ_Errado As Boolean
        Get
            Return Valor_Campo_Tipado("PERMITE_CNPJ_ERRADO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("PERMITE_CNPJ_ERRADO") = value
        End Set
    End Property

    ''' <summary>The fields a carrier may not leave blank, by the names the screen marks them with.</summary>
    Public Function Campos_Obrigatorios() As List(Of String)
        Dim Campos As New List(Of String)
        If OBRIGA_CNPJ Then Campos.Add("CNPJ")
        If OBRIGA_INSCRICAO Then Campos.Add("Inscr. Estadual")
        If OBRIGA_TELEFONE Then Campos.Add("Telefone")
        If OBRIGA_FAX Then Campos.Add("Fax")
        If OBRIGA_CEP Then Campos.Add("CEP")
        If OBRIGA_ENDERECO Then Campos.Add("Endereço")
        If OBRIGA_NUMERO Then Campos.Add("Número")
        If OBRIGA_COMPLEMENTO Then Campos.Add("Complemento")
        If OBRIGA_BAIRRO Then Campos.Add("Bairro")
        If OBRIGA_CIDADE_ESTADO Then Campos.Add("Estado") : Campos.Add("Cidade")
        If OBRIGA_PAIS Then Campos.Add("País")
        Return Campos
    End Function

    Public Property OBRIGA_CNPJ As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_CNPJ", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_CNPJ") = value
        End Set
    End Property

    Public Property OBRIGA_INSCRICAO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_INSCRICAO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_INSCRICAO") = value
        End Set
    End Property

    Public Property OBRIGA_TELEFONE As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_TELEFONE", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_TELEFONE") = value
        End Set
    End Property

    Public Property OBRIGA_FAX As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_FAX", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_FAX") = value
        End Set
    End Property

    Public Property OBRIGA_CEP As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_CEP", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_CEP") = value
        End Set
    End Property

    Public Property OBRIGA_ENDERECO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_ENDERECO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_ENDERECO") = value
        End Set
    End Property

    Public Property OBRIGA_NUMERO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_NUMERO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_NUMERO") = value
        End Set
    End Property

    Public Property OBRIGA_COMPLEMENTO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_COMPLEMENTO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_COMPLEMENTO") = value
        End Set
    End Property

    Public Property OBRIGA_BAIRRO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_BAIRRO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_BAIRRO") = value
        End Set
    End Property

    Public Property OBRIGA_CIDADE_ESTADO As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_CIDADE_ESTADO", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_CIDADE_ESTADO") = value
        End Set
    End Property

    Public Property OBRIGA_PAIS As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_PAIS", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_PAIS") = value
        End Set
    End Property

End Class
