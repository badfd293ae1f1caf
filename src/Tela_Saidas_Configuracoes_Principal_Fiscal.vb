' Adapts the shared exits configuration screen for its fiscal variant by hiding or disabling
' options once the screen has loaded. Private read-only properties reach the nested sub-screens.
' Each one takes a menu item's UserControl and, for the deeper ones, asks that screen's slider
' menu for the control of the requested type. Nothing is cached, so every read resolves the
' control again. The Loaded handler first applies changes chosen by the parent's Tipo_Tela, then
' changes common to every type, and finally clears VISIVEL_FISCAL on the configuration.
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente

Public Class Tela_Saidas_Configuracoes_Principal_Fiscal
    Inherits Tela_Saidas_Configuracoes

#Region " Telas - Geral "
    ''' <summary>
    ''' The general sub-screen is reached through its menu item, and the three properties below go
    ''' through it, so that item's control must exist when they are read.
    ''' </summary>
    Private ReadOnly Property Tela_Geral() As Tela_Saidas_Configuracoes_Geral
        Get
            Return Item_Grid_Menu_Geral.UserControl
        End Get
    End Property

    ''' <summary>
    ''' The credit receipt control is found by type in the general screen's slider, not in the
    ''' receipt screen.
    ''' </summary>
    Private ReadOnly Property Tela_Geral_Cliente() As UC_Saidas_Configuracoes_Recebimento_Credito
        Get
            Return Tela_Geral.Slider_Menu_Tela_Geral.Retorna_UserControl(Of UC_Saidas_Configuracoes_Recebimento_Credito)()
        End Get
    End Property
    Private ReadOnly Property Tela_Geral_Visualizacao() As UC_Saidas_Configuracoes_Geral_Visualizacao
        Get
            Return Tela_Geral.Slider_Menu_Tela_Geral.Retorna_UserControl(Of UC_Saidas_Configuracoes_Geral_Visualizacao)()
        End Get
    End Property
    Private ReadOnly Property Tela_Geral_Opcoes_Gerais_Fiscal() As UC_Saidas_Configuracoes_Geral_Opcoes_Gerais_Fiscal
        Get
            Return Tela_Geral.Slider_Menu_Tela_Geral.Retorna_UserControl(Of UC_Saidas_Configuracoes_Geral_Opcoes_Gerais_Fiscal)()
        End Get
    End Property

#End Region

#Region " Telas - ProdServ "
    Private ReadOnly Property Tela_Prod_Serv() As Tela_Saidas_Configuracoes_ProdServ
        Get
            Return Item_Grid_Menu_Prod_Serv.UserControl
        End Get
    End Property

    Private ReadOnly Property Tela_Prod_Serv_Descontos() As UC_Saidas_Configuracoes_ProdServ_Descontos
        Get
            Return Tela_Prod_Serv.Slider_Menu_Tela_ProdServ.Retorna_UserControl(Of UC_Saidas_Configuracoes_ProdServ_Descontos)()
        End Get
    End Property
#End Region

#Region " Telas - Recebimento "
    Private ReadOnly Property Tela_Recebimento() As Tela_Saidas_Configuracoes_Recebimento
        Get
            Return Item_Grid_Menu_Recebimento.UserControl
        End Get
    End Property

    Private ReadOnly Property Tela_Recebimento_Geral() As UC_Saidas_Configuracoes_Recebimento_Geral
        Get
            Return Tela_Recebimento.Slider_Menu_Tela_Recebimento.Retorna_UserControl(Of UC_Saidas_Configuracoes_Recebimento_Geral)()
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The Tela_Pai and Configuracao that the Loaded handler reads are not declared in this class,
    ''' so they come from the base class given these arguments.
    ''' </summary>
    Public Sub New(Tela_Pai As ITela_Movimento, Configuracao As Classe_Configuracoes_Tela_Saida)
        MyBase.New(Tela_Pai, Configuracao)
    End Sub

    ''' <summary>
    ''' Each step only sets a fixed value, so if Loaded fires again the screen ends up in the same
    ''' state.
    ''' </summary>
    Private Sub Tela_Saidas_Configuracoes_Principal_Fiscal_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Tela_Geral_Cliente.Border_Mostrar_Tela_Dados_Cliente.Visibility = System.Windows.Visibility.Collapsed

        With Tela_Pai
            ' Only Saida_PV gets the first branch. Every other Tipo_Tela falls to Case Else, whose
            ' title names ECF.
            Select Case .Tipo_Tela
                Case Enumerador.Movimento.Telas.Telas_Movimento.Saida_PV
                    Cab_Nome.Text = "Configurar essa Tela - Saídas PV"

                    Tela_Prod_Serv.Item_Grid_Submenu_Trocas.Visibility = Windows.Visibility.Collapsed

                    ' In PV the whole receipt and fiscal menu items are hidden. Only the other
                    ' branch adjusts the receipt screen's inner grid.
                    Item_Grid_Menu_Recebimento.Visibility = Windows.Visibility.Collapsed

                    Item_Grid_Menu_Fiscal.Visibility = Windows.Visibility.Collapsed

                    Tela_Geral_Opcoes_Gerais_Fiscal.Border_Limpar_Tela.Visibility = Windows.Visibility.Collapsed
                    Tela_Geral_Opcoes_Gerais_Fiscal.Border_Nao_Lancar_Lote_Venc.Visibility = Windows.Visibility.Collapsed

                ' Here the duplicate-item and password options are hidden instead of the
                ' clear-screen and lot options hidden for PV.
                Case Else
                    Cab_Nome.Text = "Configurar essa tela - Saídas ECF"

                    Tela_Geral_Opcoes_Gerais_Fiscal.Nao_Duplicar_Prod_Serv.Visibility = Windows.Visibility.Collapsed
                    Tela_Geral_Opcoes_Gerais_Fiscal.Unir_Itens_Duplicados.Visibility = Windows.Visibility.Collapsed
                    Tela_Geral_Opcoes_Gerais_Fiscal.Border_Exige_Senha_Para_Editar_Excluir.Visibility = Windows.Visibility.Collapsed
                    Tela_Geral_Opcoes_Gerais_Fiscal.Border_Exige_Senha_Para_Limpar.Visibility = Windows.Visibility.Collapsed

                    Tela_Recebimento_Geral.Grid_Outras_Opcoes.Visibility = Windows.Visibility.Collapsed

            End Select
        End With


        ' From here on the changes apply to every Tipo_Tela, after the branch-specific ones.
        Item_Menu_Frete.Visibility = Windows.Visibility.Collapsed
        Item_Menu_Impressao.Visibility = Windows.Visibility.Collapsed
        Item_Menu_Importacao.Visibility = Windows.Visibility.Collapsed

        ' Grid_Menu_Fiscal is shown for every type, even though the PV branch collapsed the
        ' separate Item_Grid_Menu_Fiscal.
        Grid_Menu_Fiscal.Visibility = Windows.Visibility.Visible

        Tela_Geral.Item_Grid_Submenu_Funcionamento.Visibility = Windows.Visibility.Collapsed

        ' The flag is cleared on the constructor's configuration every time the screen loads,
        ' whichever branch ran.
        Configuracao.VISIVEL_FISCAL = False

        Tela_Geral_Visualizacao.Border_Prod_ICMS.Visibility = Windows.Visibility.Collapsed
        Tela_Geral_Visualizacao.Border_Prod_IPI.Visibility = Windows.Visibility.Collapsed
        Tela_Geral_Visualizacao.Border_Tabela_Preco.Visibility = Windows.Visibility.Collapsed

        Tela_Geral_Visualizacao.Border_Prod_Tabela.Visibility = Windows.Visibility.Collapsed

        Tela_Geral.Item_Grid_Submenu_Personalizacao.Visibility = Windows.Visibility.Collapsed

        ' The final and total price items stay visible but cannot be changed.
        Tela_Geral_Visualizacao.Item_Prod_Preco_Final.IsEnabled = False

        Tela_Geral_Visualizacao.Item_Prod_Preco_Total.IsEnabled = False

        Tela_Prod_Serv_Descontos.StackPanel_Bloq_Desc_Prod_Promocional.Visibility = Windows.Visibility.Collapsed



    End Sub


End Class
