''' <summary>
''' Adapts the basic movement search filter to Classe_Movimento_Entrada_Tela_Entrada on
''' Tela_Movimento_Entrada. It labels the party as supplier and overrides base hooks so the
''' salesperson lookup is flagged, the party lookup accepts suppliers only and the entry
''' operation-type grid is shown.
''' </summary>
Public Class UC_Movimento_Busca_Filtro_Basico_Entrada
    Inherits UC_Movimento_Busca_Filtro_Basico(Of S9_Classes.Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)

#Region "Construtor"
    Sub New()
        MyBase.New()
        Label_Cli_For.Text = "Fornecedor"
        Label_Titulo_Cli_For.Text = "Fornecedor"
    End Sub
#End Region

#Region "Filtros"
    Protected Overrides Sub Prepara_Filtros_Vendedor()
        MyBase.Prepara_Filtros_Vendedor()
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True
    End Sub

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        ' The base is not called, so only the entry grid resource is added, and FindResource
        ' throws if that key is missing.
        Grid_Host_Tipo_Op.Children.Add(CType(Me.FindResource("Grid_Tipos_Operacoes_Entrada"), System.Windows.UIElement))
    End Sub

    Protected Overrides Sub Prepara_Filtros_Cli_For()
        MyBase.Prepara_Filtros_Cli_For()
        ' Clearing first drops whatever the base set, leaving Tipo_Fornecedor as the only type
        ' switched on.
        Me._Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Limpar_Propriedades()
        Me._Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Cliente = False
        Me._Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Revendedor = False
        Me._Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Fornecedor = True
        Me._Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Outros = False
        Me._Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Tipo_Comissionado = False
    End Sub
#End Region

End Class
