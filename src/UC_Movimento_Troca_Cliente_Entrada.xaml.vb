' The entry-side client swap, which points the base search at suppliers only, hides the recent
' list and titles the search "Fornecedores". It also resolves the chosen supplier's default entry
' operation from the database.
Imports S9_Classes
Imports JaltaRio_Funcoes

Public Class UC_Movimento_Troca_Cliente_Entrada
    Inherits CustomerSwapControl

#Region "Construtores"
    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Entrada)
        MyBase.New(Tela_Pai, False)
    End Sub
#End Region

#Region "Métodos auxiliares"
    Protected Overrides Sub Configura_Filtro_Cliente()
        ' The filter controller must exist before the With block below sets its flags.
        Call Me._Tela_Busca_Cliente.Controlador.Criar_Controlador_Filtros(True)
        With Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro
            ' Every type is cleared first and only Tipo_Fornecedor is set True at the end, so the
            ' search returns suppliers alone.
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
        End With

        'Escondendo recentes
        With Me._Tela_Busca_Cliente
            .Grid_Recentes.SetVisibility(False)
        End With
    End Sub
#End Region

#Region "Enumeradores"

#End Region

#Region "Eventos"

#End Region

#Region "Funções"
    Protected Overrides ReadOnly Property Titulo_Busca As String
        Get
            Return "Fornecedores"
        End Get
    End Property
#End Region

#Region "Propriedades"
    Protected Overrides Function Retorna_Operacao_Cli_For() As S9_Classe_Dados.Operacoes
        ' An order of zero means no default entry operation, so Nothing is returned without
        ' touching the database. Otherwise the first operation with a matching Ordem is returned,
        ' or Nothing if there is none. The Using block disposes the context even though the return
        ' happens inside it.
        If Not Cliente.Ordem_Operacao_Padrao_Entrada = 0 Then
            Using Banco_de_Dados As S9_Classe_Dados.S9DbContext = S9_Classe_Dados.S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9,
                                                       S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
                Return Banco_de_Dados.Set(Of S9_Classe_Dados.Operacoes).FirstOrDefault(Function(F) F.Ordem = Me.Cliente.Ordem_Operacao_Padrao_Entrada)
            End Using
        Else
            Return Nothing
        End If
    End Function
#End Region


End Class
