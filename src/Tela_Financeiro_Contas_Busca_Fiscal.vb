' Fiscal version of the accounts search screen: it hides card, cheque, custody, discount, protest
' and bank details, both on screen and in the search filter. The constructor lets the base screen
' build itself first, then collapses the three custody and discount status values and the related
' grid fields. It then queues the matching filter items for removal and refreshes the filter once.
' The status refresh override runs the base pass and then collapses the same three status values
' again, so they stay hidden after any refresh.
Option Strict Off
Option Explicit On

Imports System.Windows

Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Funcoes

Public Class Tela_Financeiro_Contas_Busca_Fiscal
    Inherits AccountsSearchScreen

    Sub New(ByVal Controlador As S9_Classes.IControlador_Financeiro_Busca, ByVal Verifica_Permissao_Tela_Configuracao As S9_Classes.IVerifica_Permissao_Tela_Configuracao_Busca, Optional ByVal Fechar_Tela_Automaticamente As Boolean = True, Optional ByVal Tela_Raiz_Pai As Controls.Grid = Nothing, Optional ByVal Tela_Em_Si_Pai As Controls.Grid = Nothing)
        ' Base construction must come first, because every control and the controller touched
        ' below are reached through the base class.
        MyBase.New(Controlador, Verifica_Permissao_Tela_Configuracao, Fechar_Tela_Automaticamente, Tela_Raiz_Pai, Tela_Em_Si_Pai)

        ' These three calls are repeated in Atualizar_Situacoes_Conta; keep both lists the same
        ' when adding or removing a status value.
        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Valor_Situacoes_Custodiado, False, Windows.Visibility.Collapsed, Nothing)
        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Valor_Situacoes_Descontado, False, Windows.Visibility.Collapsed, Nothing)
        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Valor_Situacoes_Descontado_Baixado, False, Windows.Visibility.Collapsed, Nothing)

        ' Card and cheque payment groups are turned off here, matching the card and cheque fields
        ' collapsed just below.
        Permite_Forma_Grupo_Cartoes = False
        Permite_Forma_Grupo_Cheques = False

        Grid_Geral_Numero_Cartao.Visibility = Windows.Visibility.Collapsed
        Grid_Geral_Numero_Cheque.Visibility = Windows.Visibility.Collapsed

        Grid_Geral_Administradora_Cartao.Visibility = Windows.Visibility.Collapsed
        Grid_Geral_Bandeira.Visibility = Windows.Visibility.Collapsed
        Grid_Geral_Lote_Cartao.Visibility = Windows.Visibility.Collapsed

        Grid_Geral_Data_Protestado.Visibility = Windows.Visibility.Collapsed

        Grid_Geral_Conta_Bancaria.Visibility = Windows.Visibility.Collapsed
        Grid_Geral_Banco.Visibility = Windows.Visibility.Collapsed

        Grid_Geral_Fornecedor_Custodia.Visibility = Windows.Visibility.Collapsed

        ' Each Itens_Filtro_Pesquisa value added to Campos_Remover mirrors a field hidden above.
        ' Atualiza_Filtro_Pesquisa runs only once, after every removal has been queued.
        With Me.Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes
            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Data_Situacao)
            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Num_Chq)
            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Codigos)

            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Administradora)
            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Lote)

            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Contas_Caderno)

            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Situacao_Cheque)

            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Conta_Bancaria)
            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Banco)

            .Campos_Remover.Add(Itens_Filtro_Pesquisa.Fornecedores_Custodia)

            .Atualiza_Filtro_Pesquisa()
        End With
    End Sub

    Protected Overrides Sub Atualizar_Situacoes_Conta()
        ' The base pass runs first, so these three values end up collapsed whatever it set.
        MyBase.Atualizar_Situacoes_Conta()

        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Valor_Situacoes_Custodiado, False, Windows.Visibility.Collapsed, Nothing)
        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Valor_Situacoes_Descontado, False, Windows.Visibility.Collapsed, Nothing)
        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Valor_Situacoes_Descontado_Baixado, False, Windows.Visibility.Collapsed, Nothing)
    End Sub
End Class
