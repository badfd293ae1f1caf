' Adapts the basic movement search filter to outgoing movements. It relabels the party as
' customer, hides the observation and internal-reference filters, and hosts the outgoing
' operation-types grid. It also narrows the vendor and customer lookups. On clearing, users
' allowed to find only their own sales get the vendor filter filled with the current user.
Imports System.Windows
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classes

Public Class UC_Movimento_Busca_Filtro_Basico_Saida
    Inherits UC_Movimento_Busca_Filtro_Basico(Of Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)

    Public Sub New()

        Label_Titulo_Cli_For.Text = "Cliente"
        Label_Cli_For.Text = "Cliente"
        Container_Observacao.Visibility = Visibility.Collapsed
        Container_Referencia_Interna.Visibility = Visibility.Collapsed

    End Sub

    Protected Overrides Sub Prepara_Filtros_Vendedor()

        MyBase.Prepara_Filtros_Vendedor()
        ' The base preparation runs first, then the vendor search is limited to records flagged as
        ' Vendedor.
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True

    End Sub

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()

        Grid_Host_Tipo_Op.Children.Add(FindResource("Grid_Tipos_Operacoes_Saida"))

    End Sub

    Protected Overrides Sub Prepara_Filtros_Cli_For()

        ' The base method is not called. The filter set is keyed by the screen type code plus
        ' "_Cli_For", so a type code of 5 gives "5_Cli_For".
        _Tela_Busca_Cliente_Fornecedor.Controlador.Criar_Controlador_Filtros(True, Tela_Pai.Controlador.Tipo_Tela.Ler_Codigo.ToString & "_Cli_For")

    End Sub

    Public Overrides Sub Limpar_Propriedades()
        MyBase.Limpar_Propriedades()
        ' This runs after the base clearing so the current user stays as the vendor filter, with
        ' searches off while the values are set.
        If Tela_Pai.Controlador.Permissoes_Movimento.VENDAS_PODE_ENCONTRAR_PROPRIAS_F11 Then
            Tela_Pai.Controlador.Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = True
            Tela_Pai.Controlador.Controlador_Filtros.Detalhe_Vendedor.Valor_Salvar = Ambiente.Usuario_Atual.Instancia.Ordem
            Tela_Pai.Controlador.Controlador_Filtros.Detalhe_Vendedor.Valor_Chave = Ambiente.Usuario_Atual.Instancia.Codigo
            Tela_Pai.Controlador.Controlador_Filtros.Detalhe_Vendedor.Valor_Detalhe = Ambiente.Usuario_Atual.Instancia.Apelido
            Tela_Pai.Controlador.Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = False
        End If
    End Sub

End Class
