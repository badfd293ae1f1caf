' Edits the settings of the product/service advanced search, bound to a settings controller that
' the parent search screen passes in. The constructor chooses the slider pages from the
' controller's Tipo and attaches a DirtyChecker to Tela_Em_Si. Loaded starts the checker, and
' DirtyChanged enables B_Gravar only while something is edited. Saving records whether a price
' table title changed, persists, resets the checker and maps validation errors to the offending
' control. Closing confirms unsaved edits, cancels them in the controller, then refocuses the
' parent and reruns its search if a title was saved.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Excecao.Excecoes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_DirtyChecker
Imports JaltaRioControls

Public Class Tela_ProdServ_Configuracoes_Busca_Avancada

#Region "Variáveis / Propriedades"

    ''' <summary>
    ''' WithEvents lets _DChecker_DirtyChanged attach through Handles; the checker watches controls
    ''' inside Tela_Em_Si.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' The parent is used for the window title, for refocusing its search box and for rerunning its
    ''' search after closing.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, S9_Classes.Linha_Pesquisa_Avancada_Prod_Serv, S9_Classes.Classe_ProdServ_Pesquisa_Avancada, Tela_ProdServ)
    Private _Controlador_Configuracoes As S9_Classes.Classe_ProdServ_Configuracoes_Busca_Avancada
    ''' <summary>
    ''' Set during a save when a price table title was modified; the close callback reads it and
    ''' clears it.
    ''' </summary>
    Private _Tabelas_Preco_Alterada As Boolean = False

    Public ReadOnly Property Controlador_Configuracoes As S9_Classes.Classe_ProdServ_Configuracoes_Busca_Avancada
        Get
            Return _Controlador_Configuracoes
        End Get
    End Property

    Public Property Tabelas_Preco_Alterada As Boolean
        Get
            Return _Tabelas_Preco_Alterada
        End Get
        Set(value As Boolean)
            _Tabelas_Preco_Alterada = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' InitializeComponent must run first because the steps after it use Slider_Menu, Cab_Nome and
    ''' Tela_Em_Si.
    ''' </summary>
    Public Sub New(Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, S9_Classes.Linha_Pesquisa_Avancada_Prod_Serv, S9_Classes.Classe_ProdServ_Pesquisa_Avancada, Tela_ProdServ), Controlador As S9_Classes.Classe_ProdServ_Configuracoes_Busca_Avancada)

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

        _Tela_Pai = Tela_Pai
        _Controlador_Configuracoes = Controlador
        ' Adicione as informações de inicialização após a chamada de InitializeComponent().

        Me.DataContext = _Controlador_Configuracoes

        ' Consulta_1 gets the two Consulta_1 pages; every other Tipo gets the Consulta_2 pages.
        If Controlador.Tipo = S9_Classes.Tipo_Busca_Avancada_Prod_Serv.Consulta_1 Then
            Slider_Menu.Items.Add(Me.FindResource("JaltaRioSlider_Item_Consulta_1_Geral"))
            Slider_Menu.Items.Add(Me.FindResource("JaltaRioSlider_Item_Consulta_1_Mostrar"))
        Else
            Slider_Menu.Items.Add(Me.FindResource("JaltaRioSlider_Item_Consulta_2_Geral"))
            Slider_Menu.Items.Add(Me.FindResource("JaltaRioSlider_Item_Consulta_2_Mostrar"))
            ' With an empty Nome_Tela, the Mantem_Busca_Consulta_Prod option on the Consulta2
            ' general page is hidden; the lookup depends on that page having just been added.
            If Controlador.Nome_Tela = "" Then
                Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral_Consulta2).Mantem_Busca_Consulta_Prod.Visibility = Visibility.Collapsed
            End If
        End If

        Cab_Nome.Text = "Configurações - " & _Tela_Pai.Label_Titulo.Text

        ' The checker is created here but only started in Loaded, once the controls hold their
        ' bound values.
        _DChecker = New DirtyChecker
        _DChecker.Container = Me.Tela_Em_Si

    End Sub

    Private Sub UC_ProdServ_Busca_Avancada_Configuracoes_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value between calls, so later Loaded events do not call Start
        ' again and reset the baseline of edits.
        Static Ja_Carregado As Boolean

        If Ja_Carregado Then Exit Sub
        Ja_Carregado = True

        _DChecker.Start()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' If the user declines to discard unsaved edits, the screen stays open.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Pending edits are dropped in the controller before hiding, so the parent does not see
        ' unsaved values.
        _Controlador_Configuracoes.Cancela_Alteracoes()

        ' The lambda runs when hiding ends. It refocuses the parent's search box and reruns the
        ' parent's search at most once per saved title change, clearing the flag so the next close
        ' does not repeat it.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            _Tela_Pai.Buscar.Focus()
                                                            If Tabelas_Preco_Alterada Then
                                                                _Tela_Pai.Buscar_Clicou_Lupa()
                                                                Tabelas_Preco_Alterada = False
                                                            End If
                                                        End Sub, False, Nothing)

    End Sub

    ''' <summary>
    ''' Setting e.Ocorreu_Erro reports a failed save back to B_Gravar.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Try

            ' Checked before Salvar_Configuracoes, while the tracker still holds pending states.
            ' Every tracked entry is cast to Configuracoes, so another entity type would throw and
            ' reach the generic Catch. Example: only PRECO3_TITULO modified gives Count 1, so the
            ' flag is set.
            If (From Entidade As System.Data.Entity.Infrastructure.DbEntityEntry In Controlador_Configuracoes.Contexto_Lista.ChangeTracker.Entries
               Where {"PRECO1_TITULO",
                      "PRECO2_TITULO",
                      "PRECO3_TITULO",
                      "PRECO4_TITULO",
                      "PRECO5_TITULO",
                      "PRECO_DESTAQUE_TITULO"}.Contains(CType(Entidade.Entity, S9_Classe_Dados.Configuracoes).Funcao) And Entidade.State = System.Data.Entity.EntityState.Modified).Count > 0 Then
                Tabelas_Preco_Alterada = True
            End If

            _Controlador_Configuracoes.Salvar_Configuracoes()
            ' Restarting makes the saved values the new clean baseline, which disables B_Gravar
            ' through DirtyChanged.
            _DChecker.Start()

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Algumas configurações somente terão efeito ao fechar e abrir a tela novamente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Validacao.Campo_Incorreto

            e.Ocorreu_Erro = True

            ' B_Voltar is the fallback target when the field name matches no case below.
            Dim Controle_Com_Mensagem As Object = Me.B_Voltar

            ' Consulta_2 maps TABELA2 to TABELA5 onto Tabela_Preco2 to Tabela_Preco5. Consulta_1
            ' maps PRECOn_ORDEM_CONS1 onto Tabela_n for n from 2 to 10; for example,
            ' PRECO7_ORDEM_CONS1 selects Tabela_7.
            If Controlador_Configuracoes.Tipo = S9_Classes.Tipo_Busca_Avancada_Prod_Serv.Consulta_2 Then
                Select Case ex.Nome_Campo
                    Case "TABELA2"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral_Consulta2).Tabela_Preco2
                    Case "TABELA3"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral_Consulta2).Tabela_Preco3
                    Case "TABELA4"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral_Consulta2).Tabela_Preco4
                    Case "TABELA5"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral_Consulta2).Tabela_Preco5
                End Select
            Else
                Select Case ex.Nome_Campo
                    Case "PRECO2_ORDEM_CONS1"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral).Tabela_2
                    Case "PRECO3_ORDEM_CONS1"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral).Tabela_3
                    Case "PRECO4_ORDEM_CONS1"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral).Tabela_4
                    Case "PRECO5_ORDEM_CONS1"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral).Tabela_5
                    Case "PRECO6_ORDEM_CONS1"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral).Tabela_6
                    Case "PRECO7_ORDEM_CONS1"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral).Tabela_7
                    Case "PRECO8_ORDEM_CONS1"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral).Tabela_8
                    Case "PRECO9_ORDEM_CONS1"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral).Tabela_9
                    Case "PRECO10_ORDEM_CONS1"
                        Controle_Com_Mensagem = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral).Tabela_10
                End Select
            End If

            ' Only a combo box gets the inline warning; the B_Voltar fallback is used only as the
            ' dialog's target.
            If TypeOf Controle_Com_Mensagem Is JaltaRioComboBox Then
                CType(Controle_Com_Mensagem, JaltaRioComboBox).Mensagem_Atencao = "A mesma tabela não pode ser selecionada mais de uma vez."
            End If

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "A mesma tabela não pode ser selecionada mais de uma vez.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, CType(Controle_Com_Mensagem, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True

            ' Only "Filial" shows a message; any other field name marks the save as failed without
            ' a dialog.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Dim UC_Geral As UC_ProdServ_Configuracoes_Busca_Avancada_Geral = Slider_Menu.Retorna_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral)
                    ' Switches the slider to the general page first, so the marked Filial_Estoque
                    ' field is visible.
                    Slider_Menu.Seleciona_UserControl(Of UC_ProdServ_Configuracoes_Busca_Avancada_Geral)(UC_Geral, Nothing)
                    UC_Geral.Filial_Estoque.Mensagem_Erro = ex.Message
                    S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, UC_Geral.Filial_Estoque, Nothing, "", TextAlignment.Center, False, True, False)
            End Select

        Catch ex As Exception

            ' Any other exception fails the save and shows its message, with B_Voltar as the
            ' dialog target.
            e.Ocorreu_Erro = True

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub UC_ProdServ_Busca_Avancada_Configuracoes_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' F2 saves through B_Gravar, and Escape follows the same confirm-and-close path as the
        ' back button.
        If e.Key = Key.F2 Then
            e.Handled = True
            B_Gravar.Gravar(False)
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            B_Voltar_Click()
        End If

    End Sub

#Region "Controles"

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' B_Gravar is enabled only while the checker reports unsaved edits.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#End Region

End Class
