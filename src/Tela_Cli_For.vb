' Handles the UI events of a client/supplier editing screen, working on the record held in
' Controlador_Cli_For.Linha. Linha.Ordem = 0 means no record is loaded, and most actions stop at
' that check with a dialog. Navigating the side list, closing and going back all ask DChecker
' first, so unsaved edits are only dropped when the user agrees. Menu clicks are routed by name to
' the documents, code-change and vendor-change panels. Photos go through a read, an optional
' replace prompt, then Grava_Foto followed by a header image refresh.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Xml.Serialization
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Sync_Classes

Partial Public Class Tela_Cli_For
    Inherits UserControl
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Checks the cadastral, billing and delivery addresses in turn. Each one passes that address's
    ''' city and state to its own city controller, then reads Codigo_Cidade_IBGE straight away, so
    ''' the check call must come before the read. A code of 0 shows the warning icon on that tab;
    ''' any other value shows the ok icon.
    ''' </summary>
    Private Sub Verifica_Codigo_IBGE_Abas()
        _Controlador_Cli_For.Controlador_Cidade_Cadastrais.VerificaCodigoIBGE(Me.Controlador_Cli_For.Linha.Cidade, Me.Controlador_Cli_For.Linha.Estado)
        If _Controlador_Cli_For.Controlador_Cidade_Cadastrais.Codigo_Cidade_IBGE = 0 Then
            _UC_Cadastrais.Exibe_Icone_IBGE_Atencao()
        Else
            _UC_Cadastrais.Exibe_Icone_IBGE_Ok()
        End If
        _Controlador_Cli_For.Controlador_Cidade_Cobranca.VerificaCodigoIBGE(Me.Controlador_Cli_For.Linha.Cidade_Cob, Me.Controlador_Cli_For.Linha.Estado_Cob)
        If _Controlador_Cli_For.Controlador_Cidade_Cobranca.Codigo_Cidade_IBGE = 0 Then
            _UC_Cobranca.Exibe_Icone_IBGE_Atencao()
        Else
            _UC_Cobranca.Exibe_Icone_IBGE_Ok()
        End If
        _Controlador_Cli_For.Controlador_Cidade_Entrega.VerificaCodigoIBGE(Me.Controlador_Cli_For.Linha.Cidade_Entr, Me.Controlador_Cli_For.Linha.Estado_Entr)
        If _Controlador_Cli_For.Controlador_Cidade_Entrega.Codigo_Cidade_IBGE = 0 Then
            _UC_Entrega.Exibe_Icone_IBGE_Atencao()
        Else
            _UC_Entrega.Exibe_Icone_IBGE_Ok()
        End If
    End Sub

    ''' <summary>
    ''' The icons appear only when the screen is enabled, the first menu entry is selected and a
    ''' saved record is loaded (Ordem &gt; 0). If any of these fails they are removed, so disabling
    ''' the screen also hides them.
    ''' </summary>
    Private Sub Tela_Em_Si_IsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Tela_Em_Si.IsEnabledChanged
        If (Tela_Em_Si.IsEnabled AndAlso Slider_Menu.SelectedIndex = 0 AndAlso Me.Controlador_Cli_For.Linha.Ordem > 0) Then
            Coloca_Icones_Cadastrais()
            Coloca_Icones_Dt_Cadastro()
        Else
            Retira_Icones_Cadastrais()
            Retira_Icones_Dt_Cadastro()
        End If
    End Sub

    ''' <summary>
    ''' When the header is docked, the icons sit at top margins 50 and 97, which keeps the 47-pixel
    ''' gap between them that the undocked layout also uses.
    ''' </summary>
    Private Sub Cabecalho_Depois_Acoplar() Handles Cabecalho.Depois_Acoplar
        Icone_Ultima_Compra.Margin = New Thickness(0, 50, -20, 0)
        Icone_Data_Cadastro.Margin = New Thickness(0, 97, -17, 0)
    End Sub
    ''' <summary>
    ''' The host window title is reset only when the parent window is a JaltaRioJanela_Host.
    ''' </summary>
    Private Sub Cabecalho_Depois_Desacoplar() Handles Cabecalho.Depois_Desacoplar
        If TypeOf Tela_Pai.Janela_Responsavel Is JaltaRioJanela_Host Then
            Tela_Pai.Janela_Responsavel.Title = "Clientes e Fornecedores - Busca"
        End If
        ' Undocking moves both icons down by 100 (50→150, 97→197) and switches to positive right
        ' margins.
        Icone_Ultima_Compra.Margin = New Thickness(0, 150, 45, 0)
        Icone_Data_Cadastro.Margin = New Thickness(0, 197, 42, 0)
    End Sub

    ''' <summary>
    ''' Only the first selected city is used, and First throws if the list is empty. The cadastral
    ''' city's Ordem, name and UF are written onto Linha, then the cadastral tab rechecks its IBGE
    ''' code.
    ''' </summary>
    Private Sub _Busca_Cidades_Selecionou_Entidade(Entidades_Selecionada As List(Of Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        Me.Controlador_Cli_For.Linha.Ordem_Cidade = Entidades_Selecionada.First.Ordem
        Me.Controlador_Cli_For.Linha.Cidade = Entidades_Selecionada.First.Cidade
        Me.Controlador_Cli_For.Linha.Estado = Entidades_Selecionada.First.UF
        _UC_Cadastrais.VerificarCodigoIBGE()
    End Sub
    Private Sub _Busca_Cidades_Entrega_Selecionou_Entidade(Entidades_Selecionada As List(Of Cidades)) Handles _Busca_Cidades_Entrega.Selecionou_Entidade
        ' Unlike the cadastral handler, the city Ordem is stored on the delivery city controller,
        ' while the name and UF still go onto Linha.
        Me.Controlador_Cli_For.Controlador_Cidade_Entrega.Ordem_Cidade = Entidades_Selecionada.First.Ordem
        Me.Controlador_Cli_For.Linha.Cidade_Entr = Entidades_Selecionada.First.Cidade
        Me.Controlador_Cli_For.Linha.Estado_Entr = Entidades_Selecionada.First.UF
        _UC_Entrega.VerificarCodigoIBGE()
    End Sub

    ''' <summary>
    ''' This is a three-way gate. With no record, the dialog returns focus to the Codigo field. In
    ''' offline mode, focus goes back to B_Informacoes. Otherwise the information screen opens for
    ''' the current Ordem.
    ''' </summary>
    Private Sub B_Informacoes_Click()
        If (Me.Controlador_Cli_For.Linha.Ordem = 0) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave um registro antes.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, _UC_Cadastrais.Codigo, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf (S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não é permitido acessar essa tela no modo offline.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Informacoes, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Dim _Nova_Tela As New Tela_Informacoes(Me.Controlador_Cli_For.Linha.Ordem, B_Informacoes, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)
            Modulo_Animacoes.Exibir_Tela(_Nova_Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If
    End Sub

    Private Sub Botao_Foto_ToolTipOpening(sender As Object, e As ToolTipEventArgs) Handles Botao_Foto.ToolTipOpening
        ' A photo string that is Nothing or only whitespace counts as no photo, so the tooltip
        ' offers to add one instead of replacing it.
        If (Me.Controlador_Cli_For.Controlador_Fotos.Linha.Foto Is Nothing) OrElse (Me.Controlador_Cli_For.Controlador_Fotos.Linha.Foto.Trim.Length = 0) Then
            Botao_Foto.ToolTip = "Adicionar Foto"
        Else
            Botao_Foto.ToolTip = "Trocar Foto"
        End If
    End Sub

    ''' <summary>
    ''' The move is cancelled if the user lacks F7/F8 permission, an async operation is running, or
    ''' an edit is in progress. Because Or does not short-circuit, Verifica_Qualquer_Async is always
    ''' called. Otherwise the user is asked about unsaved changes. The checker is paused only when
    ''' the move goes ahead.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Controlador_Cli_For.Controlador_Busca_Permissoes.PODE_USAR_F7_F8 Then
            e.Cancelar_Mover = True
        ElseIf Verifica_Qualquer_Async() Or _Editando Then
            e.Cancelar_Mover = True
        Else
            e.Cancelar_Mover = Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
            If (e.Cancelar_Mover = False) Then
                DChecker.Pausado = True
            End If
        End If
    End Sub
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' An index of -1 (cleared selection) is ignored. Declining the unsaved-changes prompt also
        ' leaves the current record in place.
        If Busca_Lateral.SelectedIndex <> -1 AndAlso DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            ' The record is reloaded only when the selected Ordem differs from the loaded one, so
            ' selecting the current record again does nothing.
            If (Me.Controlador_Cli_For.Linha.Ordem <> CType(Busca_Lateral.SelectedItem, Cli_For_Movimento).Ordem) Then
                Dim _Ordem As Integer = CType(Busca_Lateral.SelectedItem, Cli_For_Movimento).Ordem
                Me.Editar(_Ordem, False, _Ordem, True)
                Me.Setar_Foco(CType(Busca_Lateral.SelectedItem, Cli_For_Movimento).Ordem, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new confirmation screen is created on each click. ApagarCliFor runs only if that screen
    ''' raises Confirmou_Exclusao.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        Dim Controlador_Tela_Confirmar_Apagar As New Tela_Confirmar_Apagar
        AddHandler Controlador_Tela_Confirmar_Apagar.Confirmou_Exclusao, AddressOf ApagarCliFor
        Controlador_Tela_Confirmar_Apagar.Mostar(Tela_Raiz, Tela_Em_Si, "Cli_For", B_Apagar, True)
    End Sub

    ''' <summary>
    ''' Opens the documents screen filtered to the current record through Ordem_Cli_For.
    ''' Fechou_TelaDocumentos is attached so the screen can react when the documents screen closes.
    ''' The offline dialog is shown on the parent screen's root, not this one.
    ''' </summary>
    Private Sub Menu_Documentos_MouseDown()
        If (Me.Controlador_Cli_For.Linha.Ordem = 0) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave um registro antes.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, _UC_Cadastrais.Codigo, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf (S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine) Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Não é permitido acessar essa tela no modo offline.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Dim _Nova_Tela As New DocumentRegistrationScreen
            _Nova_Tela.Controlador = New Classe_Documentos
            _Nova_Tela.Controlador.Controlador_Filtro = New Classe_Documentos_Filtros(False)
            AddHandler _Nova_Tela.Fechou_Tela, AddressOf Fechou_TelaDocumentos
            _Nova_Tela.Controlador.Controlador_Filtro.Ordem_Cli_For = Me.Controlador_Cli_For.Linha.Ordem
            _Nova_Tela.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_Em_Si, JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing), True, _Menu_Pai)
        End If
    End Sub

    ''' <summary>
    ''' A record must be loaded and the user must hold PODE_ALTERAR_CODIGO. The panel is seeded with
    ''' the current code as text, and FocusNovoCodigo runs once the panel has been shown.
    ''' </summary>
    Private Sub Menu_Alterar_Codigo_MouseDown()
        If (Me.Controlador_Cli_For.Linha.Ordem = 0) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave um registro antes.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf (Not Me.Controlador_Cli_For.Controlador_Permissoes.PODE_ALTERAR_CODIGO) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o código.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            _UC_Altera_Codigo = New PartyCodeChangeControl(Me)
            _UC_Altera_Codigo.Codigo_Atual.Text = CStr(Me.Controlador_Cli_For.Linha.Codigo)
            Modulo_Animacoes.Exibir_Tela(_UC_Altera_Codigo, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, AddressOf FocusNovoCodigo, Nothing, True, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Cancelling hides the panel and hands focus back through FocusBotaoNovo.
    ''' </summary>
    Private Sub Cancelou_Alteracao_Codigo() Handles _UC_Altera_Codigo.Cancelou_Alteracao
        Modulo_Animacoes.Ocultar_Tela(_UC_Altera_Codigo, 300, 0, True, AddressOf FocusBotaoNovo, False, Nothing)
    End Sub
    ''' <summary>
    ''' Confirming enables B_Gravar and hides the panel without a focus callback.
    ''' </summary>
    Private Sub Confirmou_Alteracao_Codigo() Handles _UC_Altera_Codigo.Confirmou_Alteracao
        B_Gravar.IsEnabled = True
        Dim _Codigo_Anterior As String = _UC_Altera_Codigo.Codigo_Atual.Text
        Dim _Codigo_Novo As String = _UC_Altera_Codigo.Codigo_Alterado
        Modulo_Animacoes.Ocultar_Tela(_UC_Altera_Codigo)
    End Sub

    ''' <summary>
    ''' This checks only the vendor permission. The corporate check is done by the menu handler
    ''' before this is reached.
    ''' </summary>
    Private Sub Menu_Alterar_Vendedor_MouseDown()
        If (Not Me.Controlador_Cli_For.Controlador_Permissoes.ALTERAR_VENDEDOR) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o vendedor.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            _Tela_Altera_Vendedor = New UC_Cli_For_Altera_Vendedor(Me)
            Modulo_Animacoes.Exibir_Tela(_Tela_Altera_Vendedor, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, AddressOf MoveFocusAlteraVendedor, Nothing, True, Nothing)
        End If
    End Sub

    Private Sub Slider_Menu_SelectionChanged()
        Selecionou_Menu()
    End Sub
    ''' <summary>
    ''' If the Codigo field is focused, enabled and holds text, the typed code has not been
    ''' processed yet. In that case the click is deferred: a lambda that replays this handler is
    ''' registered once on Editar_Terminou, and focus is moved forward. On the replay, focus has
    ''' left Codigo, so the menu is dispatched.
    ''' </summary>
    Private Sub Menu_Opcoes_Clientes_Click(sender As Object, e As RoutedEventArgs)
        If _UC_Cadastrais.Codigo.IsFocused And _UC_Cadastrais.Codigo.IsEnabled And _UC_Cadastrais.Codigo.Text.Trim.Length > 0 Then
            If Chama_Click_Menu_Item Is Nothing Then
                Chama_Click_Menu_Item = Sub() Menu_Opcoes_Clientes_Click(Me, e)
                AddHandler Editar_Terminou, Chama_Click_Menu_Item
            End If
            _UC_Cadastrais.Codigo.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        Else
            ' The clicked item's name picks the action. A name that matches no case does nothing.
            Select Case Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)
                Case "MENU_CONFIGURAR_TELA"
                    Menu_Configurar_Tela_MouseDown()
                Case "MENU_ALTERAR_CODIGO"
                    Menu_Alterar_Codigo_MouseDown()
                Case "MENU_DOCUMENTOS"
                    Menu_Documentos_MouseDown()
                Case "MENU_INCLUIR_MALADIRETA"
                    Inclui_Cliente_Mala_Direta()
                Case "MENU_ALTERAR_VENDEDOR"
                    If (Not Ambiente.Seguranca.Habilita_Corporate) Then
                        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, _UC_Cadastrais.Nome, Nothing, "", TextAlignment.Center, False, True, False)
                        Exit Sub
                    Else
                        Menu_Alterar_Vendedor_MouseDown()
                    End If
            End Select
            ' Detaches the deferred replay after dispatch so it fires only once per deferred
            ' click.
            If Chama_Click_Menu_Item IsNot Nothing Then
                RemoveHandler Editar_Terminou, Chama_Click_Menu_Item
                Chama_Click_Menu_Item = Nothing
            End If
        End If
    End Sub

    Private Sub Botao_Foto_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Foto.Click
        Dim Foto_Ler As String = ""
        ' The checker is forced to load before any branch is taken, including the ones that only
        ' show a dialog.
        Me.DChecker.Forcar_Carregar(True)
        If (Not Ambiente.Seguranca.Habilita_Corporate) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Novo, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf (Me._Controlador_Cli_For.Linha.Ordem = 0) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Encontre ou grave um registro antes.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' A non-empty Foto_Ler after the read is shown as a message and nothing is saved. An
            ' empty Foto_String means no photo came back, so the handler exits quietly.
            Dim Foto_String As String = Funcoes.Arquivos_Fotos.Le_Foto_JPG(300, Foto_Ler, 260, 360)
            If (Foto_Ler <> "") Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Foto", Foto_Ler, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            ElseIf (Foto_String = "") Then
                Exit Sub
            ElseIf (Not String.IsNullOrEmpty(Me._Controlador_Cli_For.Controlador_Fotos.Linha.Foto)) Then
                ' An existing photo is replaced only after confirmation, with "Não" as the
                ' default. Only "Sim" saves it and reloads the header image.
                With New Dialogo(Tela_Raiz, Tela_Em_Si, "Trocar Foto", "Deseja realmente trocar a foto atual?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)
                    AddHandler .Dialogo_Concluido, Sub(Dialogo_Origem, Argumentos)
                                                       If Argumentos.Botao_Clicado = "Sim" Then
                                                           Grava_Foto(Foto_String)
                                                           DChecker.Ler_Imagem(Foto_Cabecalho, True)
                                                       End If
                                                   End Sub
                End With
            Else
                ' With no current photo, the new one is saved and shown without asking.
                Grava_Foto(Foto_String)
                DChecker.Ler_Imagem(Foto_Cabecalho, True)
            End If
        End If
    End Sub

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' The event is always marked handled, so the header's default close handling does not run.
        e.Handled = True
        ' When the screen was opened from the search screen, declining the prompt cancels the
        ' close. Otherwise the header's own close is always cancelled, and Fechou_Tela is raised
        ' only if the user accepts losing the changes.
        If Not Abriu_Sem_Tela_Busca Then
            e.Cancelar = Not Me.DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        Else
            If (Not Me.DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)) Then
                e.Cancelar = True
                Exit Sub
            Else
                RaiseEvent Fechou_Tela()
                e.Cancelar = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Nothing happens if the user keeps the unsaved changes. Otherwise the screen is disabled
    ''' first, which through IsEnabledChanged removes the icons, and then the parent removes it.
    ''' </summary>
    Public Sub B_Voltar_Click()
        If (Me.DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)) Then
            Me.IsEnabled = False
            _Tela_Pai.Remove_Tela()
        End If
    End Sub

End Class
