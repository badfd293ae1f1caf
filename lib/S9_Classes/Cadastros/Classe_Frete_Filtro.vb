Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The filters of a freight search (carriers or own fleet), kept per branch and user: active and/or
''' inactive rows, the state (UF) of the carrier, records per page and searching by the start of the
''' name. Gravar_Lista keeps them; Limpar_Propriedades goes back to the defaults.
''' </summary>
Public Class Classe_Frete_Filtro
    Inherits Classe_Configuracoes_Filtros_Ativo_Inativo

    ''' <summary>Nome_Tela: the name the filters of the search are kept under. Carregar: read the stored ones at once.</summary>
    Public Sub New(Nome_Tela As String, Optional Carregar As Boolean = True)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela, "", Carregar)
    End Sub

    ''' <summary>The state (UF) of the carriers listed ("": every state).</summary>
    Public Property Estado As String
        Get
            Return Valor_Campo_Tipado("Estado", "")
        End Get
        Set(value As String)
            Valor_Campo("Estado") = value
        End Set
    End Property

    ''' <summary>Back to the defaults: active rows of every state, the screen's page size.</summary>
    Public Sub Limpar_Propriedades()
        Ativo = True
        Inativo = False
        Todos_Ativo_Inativo = False
        Estado = ""
        Registros_Pagina = 0
        Buscar_Apenas_Pelo_Inicio = False
    End Sub

End Class
