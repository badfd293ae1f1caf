' Holds part of the product and service edit screen: it hides tabs according to the user's
' permission flags and switches many fields between product mode and service mode. It also guards
' the back and close actions with a confirmation to discard changes. On the first Loaded event it
' starts two dirty checkers, and the main one drives whether the save button is enabled. The
' service or product choice is kept in _Servico, and Ajusta_Menu_Slider is refreshed after every
' switch.
Imports S9_Ambiente
Imports S9_Classes
Imports S9_DirtyChecker
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports System.Data.Entity
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Partial Public Class Tela_ProdServ
    Inherits UserControl
    Implements ITela_Edicao_Local




    'Variáveis de objetos




    Private Sub Configura_Menus_Visiveis()

        ' Each permission flag that is False collapses its tab. Nothing here makes a tab visible
        ' again, so a tab hidden once stays hidden for the life of the control.
        Dim Permissoes = _Controlador_Produtos.Controlador_Permissoes

        If Not Permissoes.ABA_ADICIONAIS Then Aba_Adicionais.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_CALC_PRECO Then Aba_Calc_Preco.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_ESTOQUE Then Aba_Estoque.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_FAIXA_QTDE Then Aba_Faixa_Qtde.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_FORNECEDORES Then Aba_Fornecedores.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_FOTOS Then Aba_Fotos.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_FRACIONAMENTO Then Aba_Fracionamento.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_IMPOSTOS Then Aba_Impostos.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_INDUSTRIA Then Aba_Industria.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_LOCALIZACAO Then Aba_Localizacao.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_PRECOS Then Aba_Precos.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_PROMOCIONAL Then Aba_Promocional.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_WEB Then Aba_Web.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_SIMILARES Then Aba_Similares.Visibility = Visibility.Collapsed
        If Not Permissoes.ABA_INFO_FISCAIS Then Aba_Info_Fiscais.Visibility = Visibility.Collapsed

    End Sub


    ''' <summary>
    ''' Product-only fields receive Not Servico and service-only fields (NBS, service help) receive
    ''' Servico. For example, Servico=True hides NCM, Origem and Ex_Tipi and shows NBS. The default
    ''' False means product mode.
    ''' </summary>
    Sub Exibe_Oculta_Campos_Tipo(Optional Servico As Boolean = False)

        _Servico = Servico

        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.Label_Fabricante, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.Fabricante, Not Servico)

        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.Fabricante_Nome, Not Servico)

        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.B_Fabricante, Not Servico)

        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.Contola_Estoque, Not Servico)


        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.Nao_Incluir_Tabela, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.Nao_Imprimir_Etiqueta, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.Vendido_Peso, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.B_Ajuda_Vendido_Peso, Not Servico)

        'Aba_Adicionais
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Adicionais.Grid_Pesos, Not Servico)


        'Aba_Impostos
        'Origem
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.Label_Origem, Not Servico)
        'NCM
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.Label_NCM, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.NCM, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.NCM_Nome, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.NCM_Adicionar, Not Servico)
        'NBS
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.Label_NBS, Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.NBS, Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.NBS_Nome, Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.NBS_Adicionar, Servico)


        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.Grid_NVE, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.Origem, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.TextBlock_Tipo_Item, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.Tipo_Item, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.TextBlock_Ex_Tipi, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.Ex_Tipi, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.B_Ajuda_Sintegra_NFe_Sped_Origem, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.B_Ajuda_Sintegra_NFe_Sped, Not Servico)

        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Impostos.B_Ajuda_Sintegra_NFe_Sped_Servicos, Servico)


        ' This grid is set through Visibilidade with an explicit Visibility value instead of the
        ' boolean helper. It is shown only for services.
        If Servico Then
            Visibilidade.SetVisibilidade_Atual(_UC_Impostos.Grid_Cod_Classificacao, Visibility.Visible)
        Else
            Visibilidade.SetVisibilidade_Atual(_UC_Impostos.Grid_Cod_Classificacao, Visibility.Collapsed)

        End If



        'Aba Info Fiscal
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Info_Fiscal.Grid_Medicamentos, Not Servico)
        Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Info_Fiscal.Grid_ANP, Not Servico)


        ' The industry tab applies its own service rules, so only the flag is passed down.
        _UC_Industria.Habilita_Desabilita_Campos_Servico(Servico)

        ' The fractional-quantity panel depends on the loaded record's Tipo and not on the Servico
        ' argument. If a caller passes a flag that differs from the record's type, this panel
        ' follows the record.
        If Controlador_Produtos.Linha.Tipo = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servicos) Then
            Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.StackPanel_Qtde_Fracionada, Visibility.Collapsed)

        Else
            Visibilidade.SetVisibilidade_Atual(_UC_Cadastrais.StackPanel_Qtde_Fracionada, Visibility.Visible)
        End If

        ' Runs after all the visibility changes above.
        Ajusta_Menu_Slider()

    End Sub


    Public Event Fechou_Tela As Fechou_TelaEventHandler

    Private Sub Tela_ProdServ_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method is kept per instance. Loaded can fire again, for
        ' example when the control is re-added to the visual tree, and this flag stops the setup
        ' from running twice.
        Static _initialized As Boolean = False

        If _initialized Then Exit Sub
        _initialized = True


        Setar_Foco(0, False) 'Pode zerar o banco de dados, por isso, uso o Foco como segurança

        ' While the fiscal module is running, the dock/undock button is hidden.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If


        DChecker.Start()

        ' A second checker watches only the price-calculation screen. Its changes are tracked
        ' separately from DChecker, and only DChecker drives the save button here.
        _DChecker_Valores = New DirtyChecker

        _DChecker_Valores.Container = _UC_Calculo_Preco.Tela_Em_Si

        _DChecker_Valores.Start()

    End Sub


    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles DChecker.DirtyChanged
        ' Save is enabled only while the watched screen has unsaved changes, and it is disabled
        ' again when they are cleared.
        B_Gravar.IsEnabled = e.Dirty

    End Sub


    Public Sub B_Voltar_Click()

        ' When there was no search screen, closing goes through the control buttons. Otherwise the
        ' user must confirm discarding changes, and the control is disabled before the parent
        ' removes it so no further input reaches it.
        If Abriu_Sem_Tela_Busca Then
            Botoes_Controle_Tela.Fechar()
        Else
            If Not Confirma_Cancelar_Alteracoes() Then Exit Sub
            Me.IsEnabled = False
            _Tela_Pai.Remove_Tela()

        End If

    End Sub


    ''' <summary>
    ''' When there was no search screen, the built-in close is always cancelled. Fechou_Tela is
    ''' raised only after confirmation, which leaves the actual closing to whoever handles that
    ''' event. In the other case the close proceeds only if the user confirms.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        If Abriu_Sem_Tela_Busca Then
            e.Cancelar = True

            If Confirma_Cancelar_Alteracoes() Then
                RaiseEvent Fechou_Tela()
            End If
        Else
            e.Cancelar = Not Confirma_Cancelar_Alteracoes()

        End If


    End Sub

    ''' <summary>
    ''' Delegates to Novo with fixed arguments.
    ''' </summary>
    Public Sub B_Novo_Click()
        Novo(True, 0, False)
    End Sub
End Class
