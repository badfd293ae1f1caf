Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the price re-marking, the same for every branch and user: the folder where the prices of the
''' destination list are exported as XML before a re-marking (CAMINHO_ARQUIVO_XML), and whether they are always
''' exported (SEMPRE_EXPORTAR_XML) or the user is asked (PERGUNTAR_AO_EXPORTAR_XML).
''' </summary>
Public Class Classe_Remarcacao_Preco_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, "CONFIGURACOES_REMARCACAO_PRECO", "", True)
    End Sub

    Public Property CAMINHO_ARQUIVO_XML As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property SEMPRE_EXPORTAR_XML As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property PERGUNTAR_AO_EXPORTAR_XML As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Reads the stored settings again.</summary>
    Public Overrides Sub Pesquisar()
        Inicia_Lista_Editavel()
        Carregar_Campos()
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>Writes the settings.</summary>
    Public Overloads Sub Gravar()
        Gravar_Lista_Sync()
    End Sub

End Class
