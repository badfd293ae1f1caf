Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the receipt of delivery of future-delivery items, kept per branch (RECIBO_ENTREGA_FUTURA): a line of
''' text printed under the title (LINHA1), and whether the date, the signature line and the items' lots are printed.
''' Gravar_Linha writes them.
''' </summary>
Public Class Classe_Recibo_Entrega_Futura_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), 0, "RECIBO_ENTREGA_FUTURA", "", True)
    End Sub

    Public Property LINHA1 As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property IMPRIMIR_DATA As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property IMPRIMIR_ASSINATURA As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property IMPRIMIR_LOTE As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Writes the settings.</summary>
    Public Overrides Sub Gravar_Linha()
        Gravar_Lista_Sync()
    End Sub

End Class
