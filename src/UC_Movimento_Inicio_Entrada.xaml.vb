' Provides the entry variant of the movement start control. The constructor hands every initial
' value to the generic base unchanged, and the overrides give only the party search a filter
' controller. Validation and the salesperson, second-salesperson and commission filter setups are
' left empty.
Imports JaltaRio_Funcoes

Public Class UC_Movimento_Inicio_Entrada
    Inherits UC_Movimento_Inicio(Of S9_Classes.Movimento_Item_Entrada, S9_Classes.Classe_Movimento_Item_Entrada_Tela_Entrada, S9_Classes.Classe_Movimento_Entrada_Tela_Entrada, S9_Classes.Classe_Operacoes_Movimento_Entrada)

#Region "Inicialização"
    Public Sub New(Tela_Pai As Tela_Movimento_Entrada, Ordem_Operacao_Inicial As Integer, Ordem_Cliente_Inicial As Long, Ordem_Vendedor_Inicial As Integer, Ordem_Tabela_Inicial As Integer, Ordem_Vendedor2_Inicial As Integer, Ordem_Comissionado_Inicial As Integer, Cod_Modelo_Nota As String, Cod_Indicador_Presencial As String)
        MyBase.New(Tela_Pai, Ordem_Operacao_Inicial, Ordem_Cliente_Inicial, Ordem_Vendedor_Inicial, Ordem_Tabela_Inicial, Ordem_Vendedor2_Inicial, Ordem_Comissionado_Inicial, Cod_Modelo_Nota, Cod_Indicador_Presencial)
    End Sub

#End Region

#Region "Configuração dos filtros"

    Protected Overrides Sub Configura_Filtro_Cli_For()
        ' The filter key joins the screen type code and "_Cli_For", so a code of 3 yields
        ' "3_Cli_For".
        Me._Tela_Busca_Cliente.Controlador.Criar_Controlador_Filtros(True, (Me.Tela_Pai.Tipo_Tela.Ler_Codigo().ToString & "_Cli_For"))
        Me._Tela_Busca_Cliente.Grid_Recentes.SetVisibility(False)
    End Sub

    ''' <summary>
    ''' Empty and without MyBase, so this control runs no configuration checks when it is called.
    ''' </summary>
    Public Overrides Sub Valida_Configuracoes()

    End Sub

    Protected Overrides Sub Configura_Filtro_Vendedor()

    End Sub

    Protected Overrides Sub Configura_Filtro_Comissionado()

    End Sub

    Protected Overrides Sub Configura_Filtro_Vendedor_2()

    End Sub
#End Region

End Class
