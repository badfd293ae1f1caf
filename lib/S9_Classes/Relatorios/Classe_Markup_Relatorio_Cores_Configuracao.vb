Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The colours of the five markup ranges of the markup report (COR_LINHA1: up to Valor1 ... COR_LINHA5: above Valor4),
''' as "#AARRGGBB", kept per branch and user; Salvar_Configuracoes writes them.
''' </summary>
Public Class Classe_Markup_Relatorio_Cores_Configuracao
    Inherits Classe_Configuracoes_Filtros

    Public Const Nome_Tela As String = "CONFIGURACOES_RELATORIO_MARKUP_CORES"

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia),
                   Ordem_De(Ambiente.Usuario_Atual.Instancia), Nome_Tela, "", True)
    End Sub

    Public Property COR_LINHA1 As String
        Get
            Return Ler("#FFFF8080")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property COR_LINHA2 As String
        Get
            Return Ler("#FFFFC080")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property COR_LINHA3 As String
        Get
            Return Ler("#FFFFFF80")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property COR_LINHA4 As String
        Get
            Return Ler("#FFC0FFC0")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property COR_LINHA5 As String
        Get
            Return Ler("#FF80C0FF")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>The colour of a range (1 to 5); Nothing for none.</summary>
    Public Function Cor_Da_Faixa(Faixa As Integer) As String
        Select Case Faixa
            Case 1 : Return COR_LINHA1
            Case 2 : Return COR_LINHA2
            Case 3 : Return COR_LINHA3
            Case 4 : Return COR_LINHA4
            Case 5 : Return COR_LINHA5
        End Select
        Return Nothing
    End Function

    ''' <summary>Writes the colours; Recarregar reads them again afterwards.</summary>
    Public Sub Salvar_Configuracoes(Recarregar As Boolean)
        Gravar_Lista_Sync()
        If Recarregar Then Carregar_Campos()
    End Sub

End Class
