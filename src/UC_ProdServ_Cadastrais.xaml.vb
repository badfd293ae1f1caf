' Edits the main registration fields of a product or service record in a WPF user control hosted
' by a Tela_ProdServ parent, whose Controlador_Produtos holds the current row (Linha) and the
' lookup details (Detalhe_*). Lookup and quick-register buttons open searches or basic
' registration screens for currency, class, subclass, group, family, the three configurable search
' fields, manufacturer and sale unit. The Tipo combo decides which type-specific button (grade,
' batch, series, edition) is shown, which parent sub-modules are enabled and which icon is used.
' Pinned labels let chosen field values be snapshotted and written back into the controller
' between records. Tela_Pai must be assigned before any handler runs, because every handler
' dereferences the parent and the controller it supplies.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class FractionalStockScreen

    ''' <summary>
    ''' Parent screen; every handler reaches the root window, the owning screen, DChecker, the
    ''' Save/New/Back buttons and the slider menu through this reference.
    ''' </summary>
    Private _Tela_Pai As Tela_ProdServ

    ''' <summary>
    ''' Product controller taken from the parent in the Tela_Pai setter, so it stays Nothing until
    ''' that property is set.
    ''' </summary>
    Private _Controlador As S9_Classes.Classe_ProdServ

    ''' <summary>
    ''' Set by a left mouse press on a button inside Codigo and cleared when the next-code action
    ''' runs; exposed read-only so other code can tell whether the press came from that button.
    ''' </summary>
    Private _Botao_Proximo_Codigo_Pressionado As Boolean = False

    ''' <summary>
    ''' Sub-screens created by the type buttons; each field is replaced with a new instance on every
    ''' click.
    ''' </summary>
    Private WithEvents _UC_Grade As ProdServAwaitScreen
    Private WithEvents _UC_Lote As ProductBatchRegistrationControl
    Private WithEvents _UC_Serie As ProductSeriesControl
    Private WithEvents _UC_Edicao As ProdServDialogScreen

    ''' <summary>
    ''' Snapshot filled by Guarda_Dados_Persistentes and consumed by Retorna_Dados_Persistentes;
    ''' numeric fields hold lookup keys, with 0 meaning nothing was kept.
    ''' </summary>
    Private _G_Nome As String
    Private _G_Moeda As Integer
    Private _G_Classe As Integer
    Private _G_Tipo As String
    Private _G_Subclasse As Integer
    Private _G_Grupo As Integer
    Private _G_Familia As Integer
    Private _G_Fabricante As Integer
    Private _G_Unidade_Venda As Integer
    Private _G_Pesquisa1 As Integer
    Private _G_Pesquisa2 As Integer
    Private _G_Pesquisa3 As Integer

    Public ReadOnly Property Botao_Proximo_Codigo_Pressionado As Boolean
        Get
            Return _Botao_Proximo_Codigo_Pressionado
        End Get
    End Property

    ''' <summary>
    ''' Setting the parent also rebinds _Controlador, so assigning a different parent switches which
    ''' controller all handlers use.
    ''' </summary>
    Public Property Tela_Pai As Tela_ProdServ
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_ProdServ)
            _Tela_Pai = value
            _Controlador = _Tela_Pai.Controlador_Produtos
        End Set
    End Property

#Region " Botões Lupas (Mostrar Buscas) "

    ''' <summary>
    ''' Each lookup handler first calls Forcar_Carregar(True) on the parent's DChecker and then
    ''' opens the matching detail's Selecionar search, passing the field's current text and, after
    ''' the title, another field; across the handlers these form the chain Unidade_Venda, Moeda,
    ''' Classe, Subclasse, Grupo, Familia, Pesquisa1, Pesquisa2, Pesquisa3, Fabricante, Obs_Saidas.
    ''' </summary>
    Private Sub Moeda_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Moeda.Clicou_Lupa
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Moeda.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Moedas - Busca", Classe, Nothing, Moeda.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                              New Thickness(200, 70, 200, 70), Moeda, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Unidade_Venda_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Unidade_Venda.Clicou_Lupa
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Unidade_Venda.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Unidades de Venda - Busca", Moeda, Nothing, Unidade_Venda.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                      New Thickness(200, 70, 200, 70), Unidade_Venda, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Classe.Clicou_Lupa
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Classe.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Classes - Busca", Subclasse, Nothing, Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                               New Thickness(200, 70, 200, 70), Classe, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub


    ''' <summary>
    ''' Quick-register buttons follow the same pattern with Cadastro_Basico, passing a new
    ''' registration control, a title, the next field in the chain and a numeric argument that
    ''' varies per lookup.
    ''' </summary>
    Private Sub B_Classe_Click(sender As Object, e As RoutedEventArgs) Handles B_Classe.Click
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Classe.Cadastro_Basico(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, New UC_Cadastro_Classes,
                                       "Classes",
                                       Subclasse, 25, False, Nothing, 0)
    End Sub

    Private Sub Subclasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Subclasse.Clicou_Lupa

        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Subclasse.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Grupo, Nothing, Subclasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                  New Thickness(200, 70, 200, 70), Subclasse, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub


    Private Sub B_SubClasse_Click(sender As Object, e As RoutedEventArgs) Handles B_Subclasse.Click
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Subclasse.Cadastro_Basico(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, New UC_Cadastro_Nao_Exporta_Web,
                                       "Subclasses", Grupo, 25, False, Nothing, 0)
    End Sub

    Private Sub Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Grupo.Clicou_Lupa

        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Grupo.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Grupos - Busca", Familia, Nothing, Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                              New Thickness(200, 70, 200, 70), Grupo, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Grupo_Click(sender As Object, e As RoutedEventArgs) Handles B_Grupo.Click
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Grupo.Cadastro_Basico(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo,
                                       "Grupos", Familia, 25, False, Nothing, 0)
    End Sub

    Private Sub Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Familia.Clicou_Lupa

        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Familia.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Famílias - Busca", Pesquisa1, Nothing, Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                New Thickness(200, 70, 200, 70), Familia, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Familia_Click(sender As Object, e As RoutedEventArgs) Handles B_Familia.Click
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Familia.Cadastro_Basico(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo,
                                       "Famílias", Pesquisa1, 25, False, Nothing, 0)
    End Sub


    Private Sub Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pesquisa1.Clicou_Lupa

        _Tela_Pai.DChecker.Forcar_Carregar(True)
        ' The search title comes from the configured name of the first search field, so the
        ' caption follows the installation's configuration rather than a fixed text.
        _Controlador.Detalhe_Pesquisa1.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, _Controlador.Configuracao.PESQUISA_1 & " - Busca", Pesquisa2, Nothing, Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                  New Thickness(200, 70, 200, 70), Pesquisa1, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Pesquisa1_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisa1.Click
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        ' The title here is the shared configuration value PESQUISA_1_Compartilhada rather than
        ' the controller's instance configuration used by the lookup above.
        _Controlador.Detalhe_Pesquisa1.Cadastro_Basico(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo,
                                          Classe_ProdServ_Configuracoes.PESQUISA_1_Compartilhada, Pesquisa2, 30, False, Nothing, 0)
    End Sub

    Private Sub Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pesquisa2.Clicou_Lupa
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Pesquisa2.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, _Controlador.Configuracao.PESQUISA_2 & " - Busca", Pesquisa3, Nothing, Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                  New Thickness(200, 70, 200, 70), Pesquisa2, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Pesquisa2_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisa2.Click
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Pesquisa2.Cadastro_Basico(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo,
                                          Classe_ProdServ_Configuracoes.PESQUISA_2_Compartilhada, Pesquisa3, 30, False, Nothing, 0)
    End Sub

    Private Sub Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pesquisa3.Clicou_Lupa
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Pesquisa3.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, _Controlador.Configuracao.PESQUISA_3 & " - Busca", Fabricante, Nothing, Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                  New Thickness(200, 70, 200, 70), Pesquisa3, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Pesquisa3_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisa3.Click
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Pesquisa3.Cadastro_Basico(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo,
                                           Classe_ProdServ_Configuracoes.PESQUISA_3_Compartilhada, Fabricante, 30, False, Nothing, 0)
    End Sub

    Private Sub Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fabricante.Clicou_Lupa

        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Fabricante.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Obs_Saidas, Nothing, Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                   New Thickness(200, 70, 200, 70), Fabricante, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Unlike the lookup, which hands on to Obs_Saidas, the quick register of manufacturers hands
    ''' on to Obs.
    ''' </summary>
    Private Sub B_Fabricante_Click(sender As Object, e As RoutedEventArgs) Handles B_Fabricante.Click
        _Tela_Pai.DChecker.Forcar_Carregar(True)
        _Controlador.Detalhe_Fabricante.Cadastro_Basico(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo,
                                           "Fabricantes", Obs, 20, False, Nothing, 0)
    End Sub


#End Region '/* Botões Lupas */

#Region " Remove Telas de Grades "

    ''' <summary>
    ''' Hides the batch screen with a 200 ms animation and returns keyboard focus to B_Lote once it
    ''' is gone.
    ''' </summary>
    Public Sub Remove_Tela_Lote()
        Modulo_Animacoes.Ocultar_Tela(_UC_Lote, 200, 0, True, Sub() B_Lote.Focus(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Same as Remove_Tela_Lote for the series screen, returning focus to B_Serie.
    ''' </summary>
    Public Sub Remove_Tela_Serie()

        Modulo_Animacoes.Ocultar_Tela(_UC_Serie, 200, 0, True, Sub() B_Serie.Focus(), False, Nothing)
    End Sub

#End Region '/* Remove Telas de Grades */

#Region "Dados persistentes"


    ''' <summary>
    ''' Takes a snapshot of every field whose label is pinned, so those values can be reapplied to
    ''' the next record; an unpinned field is reset to "" or 0. Numeric fields are kept only when
    ''' their text passes IsNumeric and are then converted implicitly to Integer: pinned Moeda with
    ''' text "3" stores 3, while pinned Moeda with "abc" stores 0.
    ''' </summary>
    Public Sub Guarda_Dados_Persistentes()

        'Guarda Nome
        If Label_Nome.Pinado Then
            _G_Nome = Nome.Text
        Else
            _G_Nome = ""
        End If

        'Guarda Moeda
        If Label_Moeda.Pinado And IsNumeric(Moeda.Text) Then
            _G_Moeda = Moeda.Text
        Else
            _G_Moeda = 0
        End If

        'Guarda Classe
        If Label_Classe.Pinado And IsNumeric(Classe.Text) Then
            _G_Classe = Classe.Text
        Else
            _G_Classe = 0
        End If

        'Guarda Tipo
        If Label_Tipo.Pinado Then
            ' Tipo is read from the controller row, not from the combo, so it records the value
            ' bound to the record.
            _G_Tipo = _Tela_Pai.Controlador_Produtos.Linha.Tipo
        Else
            _G_Tipo = ""
        End If

        'Guarda Subclasse
        If Label_Subclasse.Pinado And IsNumeric(Subclasse.Text) Then
            _G_Subclasse = Subclasse.Text
        Else
            _G_Subclasse = 0
        End If

        'Guarda Grupo
        If Label_Grupo.Pinado And IsNumeric(Grupo.Text) Then
            _G_Grupo = Grupo.Text
        Else
            _G_Grupo = 0
        End If

        'Guarda Familia
        If Label_Familia.Pinado And IsNumeric(Familia.Text) Then
            _G_Familia = Familia.Text
        Else
            _G_Familia = 0
        End If

        'Guarda Fabricante
        If Label_Fabricante.Pinado And IsNumeric(Fabricante.Text) Then
            _G_Fabricante = Fabricante.Text
        Else
            _G_Fabricante = 0
        End If

        'Guarda Unidade venda
        If Label_Unidade_Venda.Pinado And IsNumeric(Unidade_Venda.Text) Then
            _G_Unidade_Venda = Unidade_Venda.Text
        Else
            _G_Unidade_Venda = 0
        End If

        'Guarda Pesquisa1
        If Label_Pesquisa1.Pinado And IsNumeric(Pesquisa1.Text) Then
            _G_Pesquisa1 = Pesquisa1.Text
        Else
            _G_Pesquisa1 = 0
        End If

        'Guarda Pesquisa2
        If Label_Pesquisa2.Pinado And IsNumeric(Pesquisa2.Text) Then
            _G_Pesquisa2 = Pesquisa2.Text
        Else
            _G_Pesquisa2 = 0
        End If

        'Guarda Pesquisa3
        If Label_Pesquisa3.Pinado And IsNumeric(Pesquisa3.Text) Then
            _G_Pesquisa3 = Pesquisa3.Text
        Else
            _G_Pesquisa3 = 0
        End If

    End Sub


    ''' <summary>
    ''' Writes the snapshot back into the controller only for labels pinned at the time of this
    ''' call; unpinned fields keep whatever the controller already holds. If a label was pinned
    ''' after the snapshot was taken, its field receives the reset value 0 or "".
    ''' </summary>
    Public Sub Retorna_Dados_Persistentes()

        'Nome
        If Label_Nome.Pinado Then
            _Tela_Pai.Controlador_Produtos.Linha.Nome = _G_Nome
        End If

        'Moeda
        If Label_Moeda.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Moeda.Valor_Chave = _G_Moeda
        End If

        'Classe
        If Label_Classe.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Classe.Valor_Chave = _G_Classe
        End If

        'Tipo
        If Label_Tipo.Pinado Then
            _Tela_Pai.Controlador_Produtos.Linha.Tipo = _G_Tipo

            ' Restoring Tipo changes the row without going through the combo handler, so the
            ' type-dependent buttons, columns and modules are refreshed here explicitly.
            Mudou_Selecao_Tipo()
        End If

        'Subclasse
        If Label_Subclasse.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Subclasse.Valor_Chave = _G_Subclasse
        End If

        'Grupo
        If Label_Grupo.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Grupo.Valor_Chave = _G_Grupo
        End If

        'Familia
        If Label_Familia.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Familia.Valor_Chave = _G_Familia
        End If

        'Fabricante
        If Label_Fabricante.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Fabricante.Valor_Chave = _G_Fabricante
        End If

        'Unidade de Venda
        If Label_Unidade_Venda.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Unidade_Venda.Valor_Chave = _G_Unidade_Venda
        End If

        'Pesquisa 1
        If Label_Pesquisa1.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Pesquisa1.Valor_Chave = _G_Pesquisa1
        End If

        'Pesquisa 2
        If Label_Pesquisa2.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Pesquisa2.Valor_Chave = _G_Pesquisa2
        End If

        'Pesquisa 3
        If Label_Pesquisa3.Pinado Then
            _Tela_Pai.Controlador_Produtos.Detalhe_Pesquisa3.Valor_Chave = _G_Pesquisa3
        End If


    End Sub

#End Region '/* Dados Persistentes */

#Region "Tipo"

    ''' <summary>
    ''' Gate for all four type buttons: returns False and shows a dialog when the record has never
    ''' been saved (Ordem = 0) or has unsaved changes, with focus going back to the parent's Save
    ''' button after the dialog.
    ''' </summary>
    Private Function Verifica_Tipo() As Boolean

        If _Tela_Pai.Controlador_Produtos.Linha.Ordem = 0 Or _Tela_Pai.DChecker.IsDirty Then
            MostrarDialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Produto", "É preciso gravar as alterações antes de abrir esta tela.", tamanho:=Tamanhos_Dialogo_Modal.Pequeno, FocoRetorno:=_Tela_Pai.B_Gravar)
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Applies the type chosen in the combo: stock columns, service-only field visibility, the
    ''' single visible type button and then the icon and sub-modules through Trocou_Tipo. Does
    ''' nothing while no item is selected.
    ''' </summary>
    Private Sub Mudou_Selecao_Tipo()

        Dim _Item_Selecionado As Classe_ProdServ_Tipo.Fonte_Dados_Detalhe = Tipo.SelectedItem

        If _Item_Selecionado Is Nothing Then Exit Sub

        'Mostra ou oculta a coluna Estoque Minimo / Ideal do Estoque
        _Tela_Pai._UC_Estoque.Lista_Estoque_Min_Ideal_Coluna_Tamanho.Visibility = If(_Item_Selecionado.Codigo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade), Visibility.Visible, Visibility.Collapsed)

        'Mostra ou oculta coluna de Cores no Estoque
        _Tela_Pai._UC_Estoque.Lista_Estoque_Min_Ideal_Coluna_Cor.Visibility = If(_Item_Selecionado.Codigo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade), Visibility.Visible, Visibility.Collapsed)

        'Esconde campos que não devem ser exibidos para o tipo Serviço
        _Tela_Pai.Exibe_Oculta_Campos_Tipo(_Controlador.Linha.Tipo = "V")

        ' Stops before touching the type buttons while B_Grade is Nothing, which also skips
        ' Trocou_Tipo in that case.
        If B_Grade Is Nothing Then Exit Sub

        ' Codes G, L, S and E each show their own button; V and any other code hide all four.
        Select Case _Item_Selecionado.Codigo
            Case "G" : Exibe_Botao_Tipo(B_Grade)
            Case "L" : Exibe_Botao_Tipo(B_Lote)
            Case "S" : Exibe_Botao_Tipo(B_Serie)
            Case "E" : Exibe_Botao_Tipo(B_Edicao)
            Case "V" : Exibe_Botao_Tipo()
            Case Else
                Exibe_Botao_Tipo()
        End Select

        Trocou_Tipo()

    End Sub


    ''' <summary>
    ''' Same button mapping as Mudou_Selecao_Tipo but driven by the row's Tipo, for when the record
    ''' changes rather than the combo selection.
    ''' </summary>
    Public Sub Mudou_Linha_Tipo()

        '20/01/2014 - Troquei o ToString() para uma atribuição de string, pois se eu aplicar um Find() na linha corrente, o .Current do fonte de dados é perdido.
        Dim _Fonte_Dados As String = _Tela_Pai.Controlador_Produtos.Linha.Tipo

        Select Case _Fonte_Dados
            Case "G" : Exibe_Botao_Tipo(B_Grade)
            Case "L" : Exibe_Botao_Tipo(B_Lote)
            Case "S" : Exibe_Botao_Tipo(B_Serie)
            Case "E" : Exibe_Botao_Tipo(B_Edicao)
            Case "V" : Exibe_Botao_Tipo()
            Case Else
                Exibe_Botao_Tipo()
        End Select

        ' True makes Trocou_Tipo build its item from the row instead of requiring a combo
        ' selection.
        Trocou_Tipo(True)

    End Sub

    ''' <summary>
    ''' Keeps at most one type button visible: every visible button whose Name differs from the
    ''' given one is hidden and collapsed, then the given one is shown. For Botao = B_Lote with
    ''' B_Grade visible, B_Grade is hidden, B_Lote is left alone in the loop and then Exibir is
    ''' called on it; with no argument all four end up hidden.
    ''' </summary>
    Public Sub Exibe_Botao_Tipo(Optional ByVal Botao As System.Windows.Controls.Button = Nothing)

        Dim _Nome_Botao As String = ""

        If Not Botao Is Nothing Then

            _Nome_Botao = Botao.Name

        End If

        If B_Grade.Visibility = Visibility.Visible And _Nome_Botao <> B_Grade.Name Then

            B_Grade.Ocultar()

            B_Grade.Visibility = Visibility.Collapsed

        End If

        If B_Lote.Visibility = Visibility.Visible And _Nome_Botao <> B_Lote.Name Then

            B_Lote.Ocultar()

            B_Lote.Visibility = Visibility.Collapsed

        End If

        If B_Serie.Visibility = Visibility.Visible And _Nome_Botao <> B_Serie.Name Then

            B_Serie.Ocultar()

            B_Serie.Visibility = Visibility.Collapsed

        End If

        If B_Edicao.Visibility = Visibility.Visible And _Nome_Botao <> B_Edicao.Name Then

            B_Edicao.Ocultar()

            B_Edicao.Visibility = Visibility.Collapsed

        End If

        If Botao Is Nothing Then Exit Sub

        Botao.Exibir()

    End Sub

    ''' <summary>
    ''' Updates the parent's icon, enables or disables six slider sub-modules and normalises the
    ''' fractional quantity decimals for the current type. With Ignora_Item_Combo the item is built
    ''' from the row's Tipo alone, so only Codigo is set on it and the tooltip receives that
    ''' object's Nome.
    ''' </summary>
    Public Sub Trocou_Tipo(Optional ByVal Ignora_Item_Combo As Boolean = False)

        Dim _Item_Selecionado As Classe_ProdServ_Tipo.Fonte_Dados_Detalhe

        If Ignora_Item_Combo Then
            _Item_Selecionado = New Classe_ProdServ_Tipo.Fonte_Dados_Detalhe With {.Codigo = _Tela_Pai.Controlador_Produtos.Linha.Tipo}
        Else
            _Item_Selecionado = Tipo.SelectedItem
            If _Item_Selecionado Is Nothing Then Exit Sub
        End If

        'Variável de controle para os sub módulos
        Dim Mostra As Boolean = True

        'Altera o ícone do produto
        If _Item_Selecionado.Codigo = "V" Then

            ' Services get the service icon style with the letter S; other types get the product
            ' style with their own code as the letter. A style not found leaves the current style
            ' in place.
            Dim _Estilo_Servico As Style = _Tela_Pai.TryFindResource("Icone_Prod_Serv_Servico")
            _Tela_Pai.Texto_Icone_Produto.Text = "S"
            If Not IsNothing(_Estilo_Servico) Then _Tela_Pai.Icone_Cliente.Style = _Estilo_Servico
            _Tela_Pai.Icone_Cliente.ToolTip = _Item_Selecionado.Nome

            'Esconde os sub Módulos
            Mostra = False

        Else

            Dim _Estilo_Produto As Style = _Tela_Pai.TryFindResource("Icone_Prod_Serv_Produto")
            _Tela_Pai.Texto_Icone_Produto.Text = _Item_Selecionado.Codigo
            If Not IsNothing(_Estilo_Produto) Then _Tela_Pai.Icone_Cliente.Style = _Estilo_Produto
            _Tela_Pai.Icone_Cliente.ToolTip = _Item_Selecionado.Nome

        End If

        'Mostra Esconde Sub Módulos
        _Tela_Pai.Slider_Menu.Retorna_UserControl(Of ProductFractionView).IsEnabled = Mostra
        _Tela_Pai.Slider_Menu.Retorna_UserControl(Of PriceRangeEditor).IsEnabled = Mostra
        _Tela_Pai.Slider_Menu.Retorna_UserControl(Of MinIdealStockControl).IsEnabled = Mostra
        _Tela_Pai.Slider_Menu.Retorna_UserControl(Of ProdServAuditScreen).IsEnabled = Mostra
        _Tela_Pai.Slider_Menu.Retorna_UserControl(Of ProdServFornecedoresScreen).IsEnabled = Mostra
        _Tela_Pai.Slider_Menu.Retorna_UserControl(Of ProdServSimilaresControl).IsEnabled = Mostra


        ' For a service, if the module currently open in the slider is one of the six just
        ' disabled, the slider moves to its first available item so a disabled module is not left
        ' on screen.
        If _Item_Selecionado.Codigo = "V" Then

            If TypeOf _Tela_Pai.Slider_Menu.SelectedItem.UserControl Is ProductFractionView _
             OrElse TypeOf _Tela_Pai.Slider_Menu.SelectedItem.UserControl Is PriceRangeEditor _
             OrElse TypeOf _Tela_Pai.Slider_Menu.SelectedItem.UserControl Is MinIdealStockControl _
             OrElse TypeOf _Tela_Pai.Slider_Menu.SelectedItem.UserControl Is ProdServAuditScreen _
             OrElse TypeOf _Tela_Pai.Slider_Menu.SelectedItem.UserControl Is ProdServFornecedoresScreen _
             OrElse TypeOf _Tela_Pai.Slider_Menu.SelectedItem.UserControl Is ProdServSimilaresControl Then
                _Tela_Pai.Slider_Menu.Seleciona_Primeiro_Disponivel()
            End If

        End If

        'Força a alteração
        _Tela_Pai.Controlador_Produtos.Envia_Propriedade_Alterada("Lista_Qtde_Fracionada")

        'Caso seja serviço e a quantidade fracionada for alterada pode ocorrer futuramente problema na importação da Nota Fiscal.

        If _Tela_Pai.Controlador_Produtos.Linha.Tipo = "V" AndAlso _Tela_Pai.Controlador_Produtos.Linha.Qtde_Fracionada_Casas_Decimais > 0 Then
            ' A service with any positive number of decimals is set to exactly 2: 3 becomes 2, 1
            ' becomes 2, and 0 stays 0.
            _Tela_Pai.Controlador_Produtos.Linha.Qtde_Fracionada_Casas_Decimais = 2
        End If

        _Tela_Pai.Controlador_Produtos.Linha.Envia_Propriedade_Alterada("Qtde_Fracionada_Casas_Decimais")

    End Sub

#End Region

#Region "Ajuda"

    ''' <summary>
    ''' The Static popup variable survives between clicks on this control, so a popup still open
    ''' stops a second one from being created; once it is hidden, the next click creates and shows a
    ''' fresh one anchored to the help button.
    ''' </summary>
    Private Sub B_Ajuda_Importar_Observacoes_NFe_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Importar_Observacoes_NFe.MouseUp

        Static _helpImportNotesPopup As Ajuda_Enviar_Observacoes_Nota

        'Se estiver aberto,
        If Not _helpImportNotesPopup Is Nothing AndAlso _helpImportNotesPopup.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then Exit Sub

        'Instancia a Ajuda
        _helpImportNotesPopup = New Ajuda_Enviar_Observacoes_Nota

        _helpImportNotesPopup.Mostrar(Me, B_Ajuda_Importar_Observacoes_NFe)

    End Sub

#End Region

#Region "Botões Tipos"
    ''' <summary>
    ''' The edition screen is constructed with the parent and the saved record's Ordem, which
    ''' Verifica_Tipo guarantees is non-zero.
    ''' </summary>
    Private Sub B_Edicao_Click(sender As Object, e As RoutedEventArgs) Handles B_Edicao.Click

        If Not Verifica_Tipo() Then Exit Sub

        _UC_Edicao = New ProdServDialogScreen(_Tela_Pai, _Controlador.Linha.Ordem)
    End Sub


    Private Sub B_Grade_Click(sender As Object, e As RoutedEventArgs) Handles B_Grade.Click

        If Not Verifica_Tipo() Then Exit Sub

        _UC_Grade = New ProdServAwaitScreen(_Tela_Pai)

        ' Shows the grade screen over the parent with a 300 ms animation and puts focus on its
        ' search box once shown.
        Modulo_Animacoes.Exibir_Tela(_UC_Grade, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Sub() _UC_Grade.Buscar.Focus(), Nothing, True, Nothing)

    End Sub

    Private Sub B_Lote_Click(sender As Object, e As RoutedEventArgs) Handles B_Lote.Click

        If Not Verifica_Tipo() Then Exit Sub

        ' The controller's batch data is initialised before the screen is created, and the screen
        ' gets this control as its parent so that Remove_Tela_Lote is reachable from it.
        _Controlador.Inicializa_Lote()
        _UC_Lote = New ProductBatchRegistrationControl
        _UC_Lote.Tela_Pai = Me
        _UC_Lote.Ordem_Prod_Serv = _Controlador.Linha.Ordem
        Modulo_Animacoes.Exibir_Tela(_UC_Lote, _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, True, 300, 0, True, Sub() _UC_Lote.Buscar.Focus(), Nothing, True, Nothing)

    End Sub

    Private Sub B_Serie_Click(sender As Object, e As RoutedEventArgs) Handles B_Serie.Click

        If Not Verifica_Tipo() Then Exit Sub

        ' Same order as the batch button: initialise the controller's series data, create the
        ' screen for the current Ordem, link it back to this control and then show it.
        _Controlador.Inicializa_Serie()

        _UC_Serie = New ProductSeriesControl(_Controlador.Linha.Ordem)
        _UC_Serie.Tela_Pai = Me

        Modulo_Animacoes.Exibir_Tela(_UC_Serie, _Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, True, 300, 0, True, Sub() _UC_Serie.Buscar.Focus(), Nothing, True, Nothing)

    End Sub

#End Region

#Region " Tipo "
    ''' <summary>
    ''' Validates a type change before applying it. Events with no added item (pure deselection) are
    ''' ignored.
    ''' </summary>
    Private Sub Tipo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Tipo.SelectionChanged


        If e.AddedItems.Count <= 0 Then Exit Sub

        'Tipo novo
        Dim _Tipo_Novo As Classe_ProdServ_Tipo.Fonte_Dados_Detalhe = Tipo.SelectedItem

        'Se não for Corporate, não pode usar Insumo/SubProduto
        If Not Ambiente.Seguranca.Habilita_Corporate AndAlso _Tipo_Novo.Codigo <> _Tela_Pai.Controlador_Produtos.Tipo_Inicial _
            AndAlso (_Tipo_Novo.Codigo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Insumo) _
                OrElse _Tipo_Novo.Codigo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.SubProduto)) Then

            ' Assigning SelectedValue raises SelectionChanged again for the initial type; that
            ' nested run passes both checks, because the code equals Tipo_Inicial, and applies the
            ' initial type before the dialog is shown.
            Tipo.SelectedValue = _Tela_Pai.Controlador_Produtos.Tipo_Inicial

            MostrarDialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "O tipo '" & _Tipo_Novo.Nome & "' é exclusivo das versões Corporate / Corporate Plus.",
                           FocoRetorno:=Tipo)
            Exit Sub
        End If

        ' Static flag kept across calls on this control: the first blocked change sets it and
        ' shows the dialog; a blocked change that arrives while it is set is dropped silently and
        ' clears it; any change that gets past this block clears it at the end.
        Static _typeChangeWarningShown As Boolean = False

        'Se deseja alterar o tipo do produto já movimentado ou entrando no estoque, cancela o processo
        If _Tela_Pai.Controlador_Produtos.Linha.Ordem > 0 AndAlso _Tipo_Novo.Codigo <> _Tela_Pai.Controlador_Produtos.Tipo_Inicial AndAlso _Tela_Pai.Controlador_Produtos.Estoque_Ja_Iniciado Then

            If _typeChangeWarningShown Then

                _typeChangeWarningShown = False
                Exit Sub

            Else

                _typeChangeWarningShown = True

            End If

            Tipo.SelectedValue = _Tela_Pai.Controlador_Produtos.Tipo_Inicial

            MostrarDialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "Você está tentando alterar o tipo do produto, porém ele já foi movimentado. Não será possível realizar essa alteração. Se desejar, apague e cadastre o produto novamente, ou deixe-o como Inativo, ou crie um novo cadastro.",
                           FocoRetorno:=Tipo)

            Exit Sub

        End If

        _typeChangeWarningShown = False

        'Esconde mostra sub módulos
        Mudou_Selecao_Tipo()
    End Sub

#End Region

    ''' <summary>
    ''' WPF raises Loaded again each time the control re-enters the visual tree, so the Static flag
    ''' limits the Trocou_Tipo call to the first load of this control.
    ''' </summary>
    Private Sub UC_ProdServ_Cadastrais_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static _loadedHandled As Boolean = False
        If _loadedHandled Then Exit Sub
        _loadedHandled = True
        Trocou_Tipo()

    End Sub


#Region "Direita Menu"

    ''' <summary>
    ''' Each checkbox change is forwarded to the parent, Checked to the matching Desce_ method and
    ''' Unchecked to the matching Sobe_ method, so the parent is told of every state change.
    ''' </summary>
    Private Sub Bloqueado_Movimento_Checked(sender As Object, e As RoutedEventArgs) Handles Bloqueado_Movimento.Checked
        _Tela_Pai.Desce_Bloqueado_Mov()
    End Sub

    Private Sub Bloqueado_Movimento_Unchecked(sender As Object, e As RoutedEventArgs) Handles Bloqueado_Movimento.Unchecked
        _Tela_Pai.Sobe_Bloqueado_Mov()
    End Sub

    Private Sub Bloqueado_Venda_Checked(sender As Object, e As RoutedEventArgs) Handles Bloqueado_Venda.Checked
        _Tela_Pai.Desce_Bloqueado_Venda()
    End Sub

    Private Sub Bloqueado_Venda_Unchecked(sender As Object, e As RoutedEventArgs) Handles Bloqueado_Venda.Unchecked
        _Tela_Pai.Sobe_Bloqueado_Venda()
    End Sub


    Private Sub Inativo_Checked(sender As Object, e As RoutedEventArgs) Handles Inativo.Checked
        _Tela_Pai.Desce_Inativo()
    End Sub

    Private Sub Inativo_Unchecked(sender As Object, e As RoutedEventArgs) Handles Inativo.Unchecked
        _Tela_Pai.Sobe_Inativo()
    End Sub

#End Region '/* Direita Menu */

    ''' <summary>
    ''' Same single-open-popup pattern as the other help handlers, for the sold-by-weight help.
    ''' </summary>
    Private Sub B_Ajuda_Vendido_Peso_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Vendido_Peso.MouseUp

        Static _helpSoldByWeightPopup As Ajuda_Vendido_Por_Peso

        'Se estiver aberto,
        If Not _helpSoldByWeightPopup Is Nothing AndAlso _helpSoldByWeightPopup.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then Exit Sub

        'Instancia a Ajuda
        _helpSoldByWeightPopup = New Ajuda_Vendido_Por_Peso

        _helpSoldByWeightPopup.Mostrar(Me, B_Ajuda_Vendido_Peso)


    End Sub

    ''' <summary>
    ''' Same single-open-popup pattern for the product website help.
    ''' </summary>
    Private Sub B_Ajuda_Site_Prod_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Site_Prod.MouseUp

        Static _helpSiteProdPopup As Ajuda_Site_ProdServ

        'Se estiver aberto,
        If Not _helpSiteProdPopup Is Nothing AndAlso _helpSiteProdPopup.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then Exit Sub

        'Instancia a Ajuda
        _helpSiteProdPopup = New Ajuda_Site_ProdServ

        _helpSiteProdPopup.Mostrar(Me, B_Ajuda_Site_Prod)

    End Sub

    ''' <summary>
    ''' Same single-open-popup pattern for the output text help.
    ''' </summary>
    Private Sub B_Ajuda_Texto_Saidas_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Texto_Saidas.MouseUp

        Static _helpOutputTextPopup As Ajuda_Texto_Saidas_ProdServ

        'Se estiver aberto,
        If Not _helpOutputTextPopup Is Nothing AndAlso _helpOutputTextPopup.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then Exit Sub

        'Instancia a Ajuda
        _helpOutputTextPopup = New Ajuda_Texto_Saidas_ProdServ

        _helpOutputTextPopup.Mostrar(Me, B_Ajuda_Texto_Saidas)

    End Sub

#Region " Nome / Código "

    ''' <summary>
    ''' Space is rejected at key level, independently of the character filter below.
    ''' </summary>
    Private Sub Codigo_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Codigo.PreviewKeyDown
        If e.Key = Key.Space Then
            e.Handled = True
        End If
    End Sub

    'Rotina que verifica se o que o usuário esta digitanto esta de acordo com o Tipo de Codigo configurado no Sistema
    Private Sub Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Codigo.PreviewTextInput

        'Inicilaiza variavel
        Dim _Tecla As String

        'Se o tipo de Codigo do Produtos for Apenas Numeros chama função que verifica a tecla com este parametro
        If _Tela_Pai.Controlador_Produtos.Configuracao.CODIGO_NUMERICO Then
            ' With numeric codes configured, only the integer check applies; otherwise the general
            ' code check applies. Either way only the first character of the composed text is
            ' tested.
            _Tecla = Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False)
        Else
            'Chamada função que Verifica Tecla
            _Tecla = Funcoes.Verifica_Tecla_Codigo(CChar(e.Text), True)
        End If

        'Se tecla for diferente de letra. numero, sublinha ou traço
        If _Tecla = "" Or _Tecla = " " Then

            'Não exibe
            e.Handled = True

            ' An empty or space result from the check means the character is not allowed, so the
            ' input is swallowed.
            Exit Sub

        End If

        ' A character whose code is 0 is also treated as rejected.
        If Asc(_Tecla) = 0 Then

            'Não exibe
            e.Handled = True

        End If


    End Sub

    ''' <summary>
    ''' The duplicate-name warning is computed only for new records (Ordem = 0); a Nothing or blank
    ''' result clears it, while a result such as "00123" produces a warning naming that code.
    ''' </summary>
    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus

        If _Tela_Pai.Controlador_Produtos.Linha.Ordem <> 0 Then Exit Sub

        Dim _Codigo_Repetido As String = _Tela_Pai.Controlador_Produtos.Busca_Nome_Repetido(Nome.Text)

        If _Codigo_Repetido Is Nothing OrElse _Codigo_Repetido.Trim.Length = 0 Then
            Nome.Mensagem_Atencao = ""
        Else
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & _Codigo_Repetido & "."
        End If

    End Sub

    ''' <summary>
    ''' Clears the mouse-press flag and fills a code only when the field is empty, so a code already
    ''' typed is never replaced; focus then moves to Nome for the next entry.
    ''' </summary>
    Protected Friend Sub Codigo_Clicou_Proximo_Codigo() Handles Codigo.Clicou_Proximo_Codigo

        _Botao_Proximo_Codigo_Pressionado = False

        If Codigo.Text <> "" Then Exit Sub

        _Controlador.Proximo_Codigo()

        Nome.Focus()

    End Sub

    ''' <summary>
    ''' Walks the visual tree up from the clicked element to the nearest Button; if there is one,
    ''' the press is recorded in _Botao_Proximo_Codigo_Pressionado.
    ''' </summary>
    Private Sub Codigo_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Codigo.PreviewMouseLeftButtonDown

        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub

        Dim _Botao = Arvore_Visual.Localiza_Visual_Parent(Of Button)(e.OriginalSource, Nothing)

        If Not _Botao Is Nothing Then
            If Not TypeOf _Botao Is Button Then Exit Sub
            _Botao_Proximo_Codigo_Pressionado = True
        End If
    End Sub

    ''' <summary>
    ''' Normalises the typed code and commits it to the parent. The first cleaning pass uses False
    ''' and is written back before the empty check, so a code that cleans to nothing leaves the
    ''' field empty and stops here.
    ''' </summary>
    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus

        Dim Codigo = Funcoes_Util_Dados.Limpa_Codigo_Produto(Me.Codigo.Text, False)

        Me.Codigo.Text = Codigo

        If String.IsNullOrEmpty(Codigo) Then Exit Sub

        ''Se o  o Btn novo estiver focado ou gravou, não gravr o menu
        If TypeOf System.Windows.Input.Keyboard.FocusedElement Is Button Then

            Dim _Botao = CType(Keyboard.FocusedElement, Button)

            Select Case _Botao.Name
                Case _Tela_Pai.B_Novo.Name
                    Exit Sub
                Case _Tela_Pai.B_Gravar.Name
                    If Not _Tela_Pai.Controlador_Produtos.Busca_Codigo_Repitido(Me.Codigo.Text) Then
                        Exit Sub
                    End If
                Case _Tela_Pai.B_Voltar.Name
                    Exit Sub
            End Select


        End If

        ' The second cleaning pass uses True, then the code is upper-cased and trimmed: text the
        ' cleaner leaves as "ab1 " becomes "AB1".
        Me.Codigo.Text = Funcoes_Util_Dados.Limpa_Codigo_Produto(Me.Codigo.Text, True)

        Me.Codigo.Text = UCase(Me.Codigo.Text).Trim

        'Grava codigo
        _Tela_Pai.Editar(Me.Codigo.Text, False, Me.Codigo.Text, False)

        ' After the code has been committed through Editar, the parent's Guarda_Dados_Persistentes
        ' is called.
        _Tela_Pai.Guarda_Dados_Persistentes()

    End Sub

#End Region

#Region "Botões Unidade de Venda"

    ''' <summary>
    ''' Opens the basic registration of sale units, handing on to the Unidade_Venda field itself.
    ''' </summary>
    Private Sub B_Unid_Venda_Click(sender As Object, e As RoutedEventArgs) Handles B_Unid_Venda.Click
        Tela_Pai.Controlador_Produtos.Detalhe_Unidade_Venda.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo, "Unidades de Venda",
                                               Unidade_Venda, 5, False, Nothing, 0)
    End Sub

    ''' <summary>
    ''' Same single-open-popup pattern for the sale unit help.
    ''' </summary>
    Private Sub B_Ajuda_Unid_Venda_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Unid_Venda.MouseUp

        Static _helpSaleUnitPopup As Ajuda_Unid_Venda

        'Se estiver aberto,
        If Not _helpSaleUnitPopup Is Nothing AndAlso _helpSaleUnitPopup.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Oculto Then Exit Sub

        'Instancia a Ajuda
        _helpSaleUnitPopup = New Ajuda_Unid_Venda()

        _helpSaleUnitPopup.Mostrar(Me, B_Ajuda_Unid_Venda)
    End Sub

#End Region '/* Botões Unidade de Venda */

#Region "Direita Menu"

    ''' <summary>
    ''' Shows the warning every time Controlar Estoque is about to be unchecked; nothing here
    ''' changes e, so the dialog alone does not stop the uncheck.
    ''' </summary>
    Private Sub Contola_Estoque_Before_UnChecked(sender As Object, e As Before_Check_UnCheckedEventArgs) Handles Contola_Estoque.Before_UnChecked
        MostrarDialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "Caso seja feita alguma movimentação do produto, com a opção de 'Controlar Estoque' desmarcada, não será possível reativar essa opção posteriormente.")
    End Sub

    ''' <summary>
    ''' Being Async Sub, this handler returns to the code raising Before_UnChecked as soon as the
    ''' awaited task is pending, so that code does not wait for the check to finish.
    ''' </summary>
    Private Async Sub Fracionar_Permitido_Before_UnChecked(sender As Object, e As Before_Check_UnCheckedEventArgs) Handles Fracionar_Permitido.Before_UnChecked
        Await Verificar_Movimentacoes_Fracionadas()

    End Sub

#End Region


End Class
