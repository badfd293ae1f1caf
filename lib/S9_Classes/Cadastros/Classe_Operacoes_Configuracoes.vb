Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the operations register of one direction (entry or exit), the same for every
''' branch and user: the fiscal fields a new operation must have (OBRIGA_*). Pesquisar reads them,
''' Salvar_Configuracoes writes them.
''' </summary>
Public Class Classe_Operacoes_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Sub New(Operacao As Enumerador.Tipos_Operacao)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, Nome_Tela(Operacao), "", True)
    End Sub

    ''' <summary>The name the settings of the direction are kept under.</summary>
    Public Shared Function Nome_Tela(Operacao As Enumerador.Tipos_Operacao) As String
        Return If(Operacao = Enumerador.Tipos_Operacao.Entrada, "CONFIGURACOES_OPERACOES_ENTRADA", "CONFIGURACOES_OPERACOES_SAIDA")
    End Function

    ''' <summary>Reads the stored settings again, dropping the unsaved changes.</summary>
    Public Sub Pesquisar()
        Cancela_Alteracoes()
        Inicia_Lista_Editavel()
        Carregar_Campos()
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>Writes the settings (Recarregar: read them again afterwards).</summary>
    Public Sub Salvar_Configuracoes(Recarregar As Boolean)
        Gravar_Lista_Sync()
        If Recarregar Then Pesquisar()
    End Sub

    Public Property OBRIGA_MODELO_NOTA As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_MODELO_NOTA", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_MODELO_NOTA") = value
        End Set
    End Property

    Public Property OBRIGA_SERIE_NOTA As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_SERIE_NOTA", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_SERIE_NOTA") = value
        End Set
    End Property

    Public Property OBRIGA_SERIE_NOTA_SCAN As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_SERIE_NOTA_SCAN", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_SERIE_NOTA_SCAN") = value
        End Set
    End Property

    Public Property OBRIGA_SUBSERIE_NOTA As Boolean
        Get
            Return Valor_Campo_Tipado("OBRIGA_SUBSERIE_NOTA", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("OBRIGA_SUBSERIE_NOTA") = value
        End Set
    End Property

End Class
