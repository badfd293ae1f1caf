''' <summary>
''' Adapts the basic movement search filter to outgoing expedition movements. The constructor
''' relabels the party fields as client, stores the flag and disables the stock menu, plus the
''' financial menu when the flag is True. Limpar_Propriedades runs the base reset and then fixes the
''' stock filters, and the financial filters unless the flag is set, on the parent controller. The
''' three Prepara_Filtros overrides each call the base preparation first and then overwrite the
''' filter of the matching search screen. The parent controller must be a
''' Classe_Movimento_Saida_Tela_Saida, or the casts fail.
''' </summary>
Public Class UC_Movimento_Busca_Filtro_Basico_Saida_Expedicao
    Inherits UC_Movimento_Busca_Filtro_Basico(Of S9_Classes.Classe_Movimento_Saida_Tela_Saida_Expedicao,
                                              Tela_Movimento_Saida)

#Region "Atributos"
    ''' <summary>
    ''' Set once in the constructor and read again in Limpar_Propriedades; when True, the financial
    ''' filter flags keep the values the base class gives them.
    ''' </summary>
    Private _EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO As Boolean
#End Region

#Region "Construtores"
    Public Sub New(EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO)
        MyBase.New()

        Me.Label_Titulo_Cli_For.Text = "Cliente"
        Me.Label_Cli_For.Text = "Cliente"

        ' The parameter is declared without a type, so its value is converted to Boolean on this
        ' assignment.
        Me._EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO = EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO

        ' The stock menu is disabled here whatever the flag's value.
        Me.Menu_Estoque.IsEnabled = False

        If Me._EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO Then
            Me.Menu_Financeiro.IsEnabled = False
        End If

    End Sub
#End Region

#Region "Sub rotinas"


    Protected Overrides Sub Prepara_Filtros_Vendedor()
        MyBase.Prepara_Filtros_Vendedor()

        ' The vendor search keeps the base preparation and also turns on the Vendedor filter flag.
        Me._Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True

    End Sub


    Public Overrides Sub Limpar_Propriedades()
        MyBase.Limpar_Propriedades()

        ' After the base reset, the search is pinned to stock-effected outgoing movements:
        ' effected is on, not-effected is off and the switch flag is cleared.
        DirectCast(Me.Tela_Pai.Controlador, S9_Classes.Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Estoque_Efetivado = True
        DirectCast(Me.Tela_Pai.Controlador, S9_Classes.Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Estoque_Nao_Efetivado = False
        DirectCast(Me.Tela_Pai.Controlador, S9_Classes.Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Habilita_Trocar_Efetivacao_Estoque = False

        'Se o parâmetro EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO for TRUE não seleciona o filtro de financeiro efetivado.
        If Not Me._EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO Then
            ' When the flag is True, these two financial flags keep whatever
            ' MyBase.Limpar_Propriedades set.
            DirectCast(Me.Tela_Pai.Controlador, S9_Classes.Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Financeiro_Efetivado = True
            DirectCast(Me.Tela_Pai.Controlador, S9_Classes.Classe_Movimento_Saida_Tela_Saida).Controlador_Filtros.Financeiro_Nao_Efetivado = False
        End If

    End Sub

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        ' The base version is not called, so the host receives only the outgoing operation-types
        ' grid; FindResource throws if the key is not found.
        Me.Grid_Host_Tipo_Op.Children.Add(DirectCast(Me.FindResource("Grid_Tipos_Operacoes_Saida"), System.Windows.UIElement))
    End Sub

    Protected Overrides Sub Prepara_Filtros_Cli_For()
        MyBase.Prepara_Filtros_Cli_For()

        With Me._Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro
            ' Clearing the filter first means only the Cliente type is left on, and the other four
            ' types are off.
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Outros = False
            .Tipo_Comissionado = False
        End With
    End Sub

    Protected Overrides Sub Prepara_Filtros_Prod_Serv()
        MyBase.Prepara_Filtros_Prod_Serv()

        Me._Tela_Busca_Prod_Serv.Label_Titulo.Text = "Produtos - Busca"

        ' The product search allows every kind but services and shows 3 records per page.
        With Me._Tela_Busca_Prod_Serv.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Serie = True
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Grade = True
            .Tipo_Edicao = True
            .Tipo_Servico = False
            .Registros_Pagina = 3
        End With

        ' The Tipo_Servico checkbox is also disabled; this cast needs UserControl_Filtro to be a
        ' Tela_ProdServ_Busca_Filtro.
        DirectCast(DirectCast(Me._Tela_Busca_Prod_Serv.UserControl_Filtro, Tela_ProdServ_Busca_Filtro).Tipo_Servico, JaltaRioControls.JaltaRioCheckBox).IsEnabled = False
    End Sub

#End Region

End Class
