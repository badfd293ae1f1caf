Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filter of the to-do search that each user keeps per branch (Configuracoes_Filtros of the screen "A_Fazer"):
''' the area searched.
''' </summary>
Public Class Classe_A_Fazer_Filtros
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_Filial_Atual(), Ordem_Usuario_Atual(), "A_Fazer", "Ordem_Area", True)
        Detalhe_Areas.Valor_Salvar = Ordem_Area_Gravada()
    End Sub

    Public ReadOnly Property Detalhe_Areas As New Detalhes_Sub_Tabela(Of A_Fazer_Areas)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The code of the area typed in the filter.</summary>
    Public Property Area_Busca As String
        Get
            Return If(Detalhe_Areas.Valor_Chave Is Nothing, "", Detalhe_Areas.Valor_Chave.ToString())
        End Get
        Set(value As String)
            Detalhe_Areas.Valor_Chave = value
        End Set
    End Property

    ''' <summary>The area searched (0: all).</summary>
    Public ReadOnly Property Ordem_Area As Integer
        Get
            Return CInt(Val(If(Detalhe_Areas.Valor_Salvar, 0)))
        End Get
    End Property

    Private Function Ordem_Area_Gravada() As Object
        Dim Valor = Valor_Campo("Ordem_Area", 0)
        If CInt(Val(If(Valor, 0))) = 0 Then Return Nothing
        Return CInt(Val(Valor))
    End Function

    ''' <summary>Keeps the filter for the user.</summary>
    Public Overrides Sub Gravar_Lista()
        Valor_Campo("Ordem_Area") = Ordem_Area.ToString()
        Gravar_Lista_Sync()
    End Sub

    Public Sub Limpar_Propriedades()
        Detalhe_Areas.Valor_Salvar = Nothing
        Envia_Propriedade_Alterada("Area_Busca")
    End Sub

End Class
