' Handles the additional-data part of a payable/receivable entry, which sits inside an
' AccountEntryScreen found by walking up the visual tree. The salesperson and cost-centre lookups
' start here, but the results are written into detail objects on the parent screen's controller.
' The two salesperson fields share one employee search. A flag set when a search opens tells the
' completion handler which detail to fill. Numeric entry fields filter their keystrokes, and help
' popups and a cost-centre registration screen are shown over the parent screen.
Imports System.Windows
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports System.Data.Entity
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Windows.Media.Animation

''' <summary>
''' Every lookup assumes the control sits inside an AccountEntryScreen whose Controlador is a
''' Classe_Financeiro_Contas_v2, because each handler casts it with CType, which throws if the type
''' differs.
''' </summary>
Public Class UC_Contas_Pagar_Receber_Lancamento_Adicionais

#Region "Enum"

    ''' <summary>
    ''' Identifies which field opened the shared employee search, so that Terminou_Pesquisa knows
    ''' which detail on the controller receives the chosen employee.
    ''' </summary>
    Private Enum Tipo_Tela
        Vendedor1
        Vendedor2
        Comissionado
    End Enum

#End Region

#Region "Buscas"

    ''' <summary>
    ''' One search instance is shared by both salesperson fields. WithEvents lets Terminou_Pesquisa
    ''' handle whichever instance is currently assigned, and assigning Nothing or a new instance
    ''' unhooks the previous one.
    ''' </summary>
    Private WithEvents _Pesquisa_Tecnico_Vendedor As Tela_Busca_Simples(Of S9DbContext,
                                                Funcionarios,
                                                S9_Classe_Dados.Funcionarios,
                                                S9_Classes.Classe_Funcionarios,
                                                Tela_Funcionarios)

    ''' <summary>
    ''' Each lupa handler sets this just before its search opens, and it is read only when that
    ''' search finishes.
    ''' </summary>
    Private _Tipo_Tela_Aberta As Tipo_Tela
#End Region

    ''' <summary>
    ''' The waiting indicator that is hidden once the cost-centre screen has finished closing.
    ''' </summary>
    Private _Espera_Circular As New Espera_Circular

#Region "Propriedades de Tela "

    Private ReadOnly Property Tela_Pai As AccountEntryScreen
        Get
            ' The Static local keeps the ancestor for each control instance, so the visual tree is
            ' walked only until a parent is found. A Nothing result leaves the cache empty, and
            ' the walk repeats on the next access.
            Static _Tela_Pai As AccountEntryScreen
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of AccountEntryScreen)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

#End Region

#Region "ControlS de Ajuda"

    Private Sub B_Ajuda_Inf_Saida_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Inf_Saida.MouseUp

        ' Static keeps the last popup between clicks. A new one is created only when none exists
        ' or the last one was closed, so repeated clicks while it is open do not stack popups.
        Static Ajuda_Inf_Saida As Ajuda_Inf_Saidas_Contas_Rec

        If Ajuda_Inf_Saida Is Nothing OrElse Ajuda_Inf_Saida.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda_Inf_Saida = New Ajuda_Inf_Saidas_Contas_Rec
            Ajuda_Inf_Saida.Mostrar(Me, B_Ajuda_Inf_Saida, Nothing)

        End If

    End Sub

    Private Sub B_Ajuda_Competencia_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Competencia.MouseUp

        ' Same pattern as the exit-info help: one popup at a time, recreated only after it has
        ' been closed.
        Static Ajuda_Competencia As Ajuda_Competencia_Lancamento

        If Ajuda_Competencia Is Nothing OrElse Ajuda_Competencia.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            Ajuda_Competencia = New Ajuda_Competencia_Lancamento
            Ajuda_Competencia.Mostrar(Me, B_Ajuda_Competencia, Nothing)

        End If

    End Sub

#End Region

#Region "Rotinas de Busca"

    ''' <summary>
    ''' Opens the employee search for the first salesperson field. Each click builds a new search,
    ''' so no filter or template state carries over from an earlier search.
    ''' </summary>
    Private Sub Busca_Vendedor_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Vendedor.Clicou_Lupa

        _Tipo_Tela_Aberta = Tipo_Tela.Vendedor1

        _Pesquisa_Tecnico_Vendedor = Nothing
        _Pesquisa_Tecnico_Vendedor = New Tela_Busca_Simples(Of S9DbContext,
                                                S9_Classe_Dados.Funcionarios,
                                                S9_Classe_Dados.Funcionarios,
                                                S9_Classes.Classe_Funcionarios,
                                                Tela_Funcionarios)("Funcionários - Busca",
                                                                       {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                       "Estilo_Expander_Busca_Financeiro",
                                                                       "Estilo_Borda_Externa_Financeiro",
                                                                       "Nome",
                                                                       New Tela_Funcionarios_Busca_Filtro, Nothing,
                                                                       Nothing,
                                                                       False,
                                                                       False,
                                                                       Nothing,
                                                                       "", "Últimos Acessados",
                                                                       Nothing, True,
                                                                       Nothing,
                                                                       False,
                                                                       S9_Ambiente.Ambiente.Versao_Shop.Shop,
                                                                       New S9_Classes.Classe_Funcionarios(False, False),
                                                                       Nothing,
                                                                       Nothing,
                                                                       "",
                                                                       Nothing)

        ' Photos are searched only while the full template is shown. Switching back to the simple
        ' or medium template turns them off again.
        AddHandler _Pesquisa_Tecnico_Vendedor.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Tecnico_Vendedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

        With _Pesquisa_Tecnico_Vendedor.Controlador.Controlador_Filtro

            ' The filter is reset first. It is then limited to active employees flagged only as
            ' salesperson, with the technician and combined flags off, and 3 records per page.
            .Limpar_Propriedades()

            .Todos_Ativo_Inativo = False
            .Ativo = True

            .Registros_Pagina = 3
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False

        End With

        ' Vendedor2 goes in the third position, followed by the first field's text, and the first
        ' field itself is passed further on. The Vendedor2 handler passes Inf_Saida_Inf_Sequencia,
        ' its own text and itself in the same positions.
        _Pesquisa_Tecnico_Vendedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Me.Vendedor2, Me.Vendedor.Text, New Thickness(10),
                                                 Vendedor, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Mirrors the first salesperson handler. Only the recorded field, the control passed third and
    ''' the field handed to the search differ.
    ''' </summary>
    Private Sub Busca_Vendedor2_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Vendedor2.Clicou_Lupa

        _Tipo_Tela_Aberta = Tipo_Tela.Vendedor2

        _Pesquisa_Tecnico_Vendedor = Nothing
        _Pesquisa_Tecnico_Vendedor = New Tela_Busca_Simples(Of S9DbContext,
                                                S9_Classe_Dados.Funcionarios,
                                                S9_Classe_Dados.Funcionarios,
                                                S9_Classes.Classe_Funcionarios,
                                                Tela_Funcionarios)("Funcionários - Busca",
                                                                       {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                       "Estilo_Expander_Busca_Financeiro",
                                                                       "Estilo_Borda_Externa_Financeiro",
                                                                       "Nome",
                                                                       New Tela_Funcionarios_Busca_Filtro, Nothing,
                                                                       Nothing,
                                                                       False,
                                                                       False,
                                                                       Nothing,
                                                                       "", "Últimos Acessados",
                                                                       Nothing, True,
                                                                       Nothing,
                                                                       False,
                                                                       S9_Ambiente.Ambiente.Versao_Shop.Shop,
                                                                       New S9_Classes.Classe_Funcionarios(False, False),
                                                                       Nothing,
                                                                       Nothing,
                                                                       "",
                                                                       Nothing)

        AddHandler _Pesquisa_Tecnico_Vendedor.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Tecnico_Vendedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

        With _Pesquisa_Tecnico_Vendedor.Controlador.Controlador_Filtro

            .Limpar_Propriedades()

            .Todos_Ativo_Inativo = False
            .Ativo = True

            .Registros_Pagina = 3
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False
            .Vendedor_Tecnico = False
            .Tecnico = False

        End With

        _Pesquisa_Tecnico_Vendedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Me.Inf_Saida_Inf_Sequencia, Me.Vendedor2.Text, New Thickness(10),
                                                 Vendedor2, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Routes the chosen employee to Detalhe_Vendedor or Detalhe_Vendedor2, depending on
    ''' _Tipo_Tela_Aberta. Cancelado is not read, and a Nothing selection leaves the detail's values
    ''' as they were.
    ''' </summary>
    Private Sub _Pesquisa_Tecnico_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Tecnico_Vendedor.Terminou_Pesquisa

        Select Case _Tipo_Tela_Aberta

            Case Tipo_Tela.Vendedor1

                ' Searches on the detail are disabled while the key, saved value and display text
                ' are written. They are turned back on afterwards whether or not a selection was
                ' made.
                CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor.Desabilita_Buscas = True

                If Entidade_Selecionada IsNot Nothing Then

                    ' For example, choosing an employee with Codigo 7 puts 7 in Valor_Chave, that
                    ' employee's Ordem in Valor_Salvar and its Apelido in Valor_Detalhe.
                    CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
                    CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
                    CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido

                End If

                CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor.Desabilita_Buscas = False

            Case Tipo_Tela.Vendedor2

                ' Same sequence as the first field, aimed at the second salesperson detail.
                CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor2.Desabilita_Buscas = True

                If Entidade_Selecionada IsNot Nothing Then

                    CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor2.Valor_Chave = Entidade_Selecionada.Codigo
                    CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor2.Valor_Salvar = Entidade_Selecionada.Ordem
                    CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor2.Valor_Detalhe = Entidade_Selecionada.Apelido

                End If

                CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Vendedor2.Desabilita_Buscas = False

        End Select

        ' Releasing the search unhooks its events, so any later Terminou_Pesquisa can only come
        ' from a newly opened search.
        _Pesquisa_Tecnico_Vendedor = Nothing

    End Sub

#Region "Centro Custo"

    Private Sub Centro_Custo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Centro_Custo.Clicou_Lupa

        ' The controller's cost-centre detail runs the selection itself. It receives the parent
        ' screen, the Competencia control, the field's current text and the field, with a 200 by
        ' 70 margin around the popup.
        CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Centro_De_Custo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                                "Centros de Custos - Busca", Competencia, Nothing,
                                                          Centro_Custo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                          New Thickness(200, 70, 200, 70), Centro_Custo, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#End Region

    Private Sub Inf_Saida_Cupom_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Inf_Saida_Cupom.PreviewTextInput

        ' Each typed piece of text is checked with Verifica_Tecla_Integer. When the check returns
        ' an empty string the input is marked handled, so the character never reaches the text
        ' box.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then

            e.Handled = True

        End If

    End Sub

    Private Sub Inf_Saida_Parcela_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Inf_Saida_Parcela.PreviewTextInput

        ' Same integer-only keystroke filter as the coupon field.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then

            e.Handled = True

        End If

    End Sub

    Private Sub Inf_Saida_Inf_Sequencia_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Inf_Saida_Inf_Sequencia.PreviewTextInput

        ' Same integer-only keystroke filter as the coupon field.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then

            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' The invoice field accepts the same characters as the integer fields plus "/", so "12/3" can
    ''' be typed while a letter is blocked.
    ''' </summary>
    Private Sub Inf_Saida_Fatura_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Inf_Saida_Fatura.PreviewTextInput

        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then

            ' A slash passes even though the integer check rejects it; anything else the check
            ' rejects is swallowed.
            If e.Text <> "/" Then

                e.Handled = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' The cost-centre registration screen. WithEvents wires Gravou and Fechou_Tela to whichever
    ''' instance is current.
    ''' </summary>
    Private WithEvents _Cad_Centro_Custo As CostCenterScreen

    ''' <summary>
    ''' Builds a fresh registration screen on each click. Its size is fixed at 800 by 430 with the
    ''' same values as minimums, so it cannot be shrunk. Its styles come from this control's
    ''' resources.
    ''' </summary>
    Private Sub B_Centro_Custo_Click(sender As Object, e As RoutedEventArgs) Handles B_Centro_Custo.Click

        _Cad_Centro_Custo = New CostCenterScreen
        _Cad_Centro_Custo.Width = 800
        _Cad_Centro_Custo.Height = 430
        _Cad_Centro_Custo.MinWidth = 800
        _Cad_Centro_Custo.MinHeight = 430

        _Cad_Centro_Custo.Borda_Externa.Style = CType(Resources("Estilo_Borda_Externa_Financeiro"), Style)
        _Cad_Centro_Custo.Faixa_Rectangle.Style = CType(Resources("Estilo_Faixa_Separa_Cabecalho_Escritorio"), Style)

        ' The screen gets its own cost-centre search, with simple and full templates, ordered by
        ' Nome, using the Normal shop version instead of Shop.
        _Cad_Centro_Custo.Configura(New Tela_Busca_Simples(Of S9DbContext,
                                                S9_Classe_Dados.Centro_Custo,
                                                S9_Classe_Dados.Centro_Custo,
                                                S9_Classes.Classe_Centro_Custo,
                                                CostCenterScreen)("Centro de Custos - Busca", {"Busca_Simples_Centro_Custos", "Busca_Completa_Centro_Custos"}, "", "Estilo_Borda_Externa_Financeiro", "Nome", Nothing, Nothing,
        Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing,
        True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Normal, Nothing, Nothing, Nothing, "", Nothing), True)

        ' The screen is shown over the parent screen with a 300 animation duration, the same
        ' duration used when it is hidden.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Cad_Centro_Custo, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' On save, the new record's Codigo, Ordem and Nome are copied into the controller's
    ''' cost-centre detail, with searches disabled during the writes. A Nothing record skips the
    ''' update, but the screen is still hidden.
    ''' </summary>
    Private Sub Cad_Plano3_Gravou(Registro As S9_Classe_Dados.Centro_Custo) Handles _Cad_Centro_Custo.Gravou

        If Registro IsNot Nothing Then

            CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Centro_De_Custo.Desabilita_Buscas = True

            CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Centro_De_Custo.Valor_Chave = Registro.Codigo
            CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Centro_De_Custo.Valor_Salvar = Registro.Ordem
            CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Centro_De_Custo.Valor_Detalhe = Registro.Nome

            CType(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Detalhe_Centro_De_Custo.Desabilita_Buscas = False

        End If

        ' When the hide animation ends, the waiting indicator is hidden as well and focus returns
        ' to the cost-centre field.
        Modulo_Animacoes.Ocultar_Tela(_Cad_Centro_Custo, 300, 0, True, Sub()
                                                                          Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
                                                                          Centro_Custo.Focus()
                                                                      End Sub, False, Nothing)

    End Sub

    ''' <summary>
    ''' Closing without saving hides the screen the same way as Gravou, but leaves the cost-centre
    ''' detail unchanged.
    ''' </summary>
    Private Sub Cad_Plano3_Fechou_Tela() Handles _Cad_Centro_Custo.Fechou_Tela

        Modulo_Animacoes.Ocultar_Tela(_Cad_Centro_Custo, 300, 0, True, Sub()
                                                                          Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
                                                                          Centro_Custo.Focus()
                                                                      End Sub, False, Nothing)

    End Sub

End Class
