' Code-behind for a WPF editing screen for products and services. It moves focus into the register
' panel and asks the register, additional and tax panels to save or restore their persistent data.
' It loads product photos behind per-slot wait spinners and plays slide-down and slide-up
' storyboards for three banners, each kept in step by its own flag. It also closes child screens,
' writing a log line and passing a focus callback, and opens the screen embedded without the side
' search. The rest copies another record, confirms deletion, and checks for unsaved prices and
' changes before leaving.
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class Tela_ProdServ
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

#Region "Interface ITela"
    ''' <summary>
    ''' Works only while the register panel is the selected slider item. Procura_Codigo defaults to
    ''' 0, which becomes "0". Any other code, or a disabled Codigo box, sends focus to Nome with its
    ''' text selected; for example 15 gives "15". Otherwise focus goes to Codigo so a code can be
    ''' typed.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub
        Dim codigo As String
        codigo = Procura_Codigo.ToString
        If Me.Slider_Menu.SelectedItem IsNot Nothing Then
            If Me.Slider_Menu.SelectedItem.UserControl.Equals(_UC_Cadastrais) Then
                Me._UC_Cadastrais.Focus()

                If Not Me._UC_Cadastrais.Codigo.IsEnabled Or codigo <> "0" Then
                    Me._UC_Cadastrais.Nome.Focus()
                    Me._UC_Cadastrais.Nome.SelectAll()
                Else
                    Me._UC_Cadastrais.Codigo.Focus()
                End If

            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Delegates to the three panels in a fixed order; Retorna_Dados_Persistentes below calls the
    ''' same panels in the same order.
    ''' </summary>
    Public Sub Guarda_Dados_Persistentes()
        Me._UC_Cadastrais.Guarda_Dados_Persistentes()
        Me._UC_Adicionais.Guarda_Dados_Persistentes()
        Me._UC_Impostos.Guarda_Dados_Persistentes()
    End Sub
    Public Sub Retorna_Dados_Persistentes()
        Me._UC_Cadastrais.Retorna_Dados_Persistentes()
        Me._UC_Adicionais.Retorna_Dados_Persistentes()
        Me._UC_Impostos.Retorna_Dados_Persistentes()
    End Sub
    ''' <summary>
    ''' Marks the header photo as done and hides its spinner. Clearing the reference makes a second
    ''' call skip the hide.
    ''' </summary>
    Public Sub Cancela_Tudo()
        Me._Concluido_Foto_Cabecalho = True
        If Me._Espera_Circular_Pequena_Foto IsNot Nothing Then
            Modulo_Animacoes.Ocultar_Tela(Me._Espera_Circular_Pequena_Foto)
            Me._Espera_Circular_Pequena_Foto = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Each photo slot has its own spinner in _Lista_Espera_Circular, created here on demand and
    ''' released again at the end. This allows separate slots to show a spinner at the same time.
    ''' </summary>
    Private Sub Carrega_Foto(ByVal Indice As Integer)

        '-------> CRIAR O Espera_Circular_Pequena CASO ElE NÃO EXISTA NO Lista_Espera_Circular
        If Me._Lista_Espera_Circular(Indice) Is Nothing Then
            Me._Lista_Espera_Circular(Indice) = New Espera_Circular_Pequena
        End If

        '-------> COLOCAR O ESPERA NO CONTAINER CORRESPONDENTE
        Dim Container As Grid = Nothing
        Dim Container_Desabilitar As Grid = Nothing
        ' Index 0 is the main image and 1 to 4 are the alternatives. The spinner overlays and
        ' disables the same grid.
        Select Case Indice
            Case 0
                Container = Me._UC_Fotos.Grid_Imagem_Principal
                Container_Desabilitar = Me._UC_Fotos.Grid_Imagem_Principal
            Case 1
                Container = Me._UC_Fotos.Grid_Imagem_Alternativa1
                Container_Desabilitar = Me._UC_Fotos.Grid_Imagem_Alternativa1
            Case 2
                Container = Me._UC_Fotos.Grid_Imagem_Alternativa2
                Container_Desabilitar = Me._UC_Fotos.Grid_Imagem_Alternativa2
            Case 3
                Container = Me._UC_Fotos.Grid_Imagem_Alternativa3
                Container_Desabilitar = Me._UC_Fotos.Grid_Imagem_Alternativa3
            Case 4
                Container = Me._UC_Fotos.Grid_Imagem_Alternativa4
                Container_Desabilitar = Me._UC_Fotos.Grid_Imagem_Alternativa4
        End Select

        ' Any index outside 0 to 4 leaves both grids Nothing, so the method stops before it shows
        ' or loads anything.
        If Container Is Nothing Or Container_Desabilitar Is Nothing Then Exit Sub

        '-------> Mostrar o espera
        Modulo_Animacoes.Exibir_Tela(Me._Lista_Espera_Circular(Indice), Container, Container_Desabilitar)

        '-------> SETAR O CAMPO IMAGEM DE ACORDO COM O INDICE

        Dim Imagem As Object = Nothing

        ' The image shown is whatever Controlador_Fotos holds for this index at the moment of the
        ' call.
        Imagem = Me.Controlador_Produtos.Controlador_Fotos.Foto_Source(Indice)


        '-------> CARREGAR A FOTO
        Me._UC_Fotos.Define_Imagem(Indice, Imagem)

        '-------> OCULTAR O ESPERA
        Modulo_Animacoes.Ocultar_Tela(Me._Lista_Espera_Circular(Indice), 200)

        '-------> FINALMENTE EXCLUIR O ESPERA DO Lista_Espera_Circular
        Me._Lista_Espera_Circular(Indice) = Nothing
    End Sub
    ''' <summary>
    ''' The current photo is removed first. The source and size read after that removal are kept as
    ''' the values to restore. Both are then cleared before the chooser opens.
    ''' </summary>
    Private Async Sub Muda_Fotos(Campo_Foto As JaltaRioImage, ByVal Indice As Integer)

        '-------> EXCLUIR A FOTO CORRENTE DO Controlador_Fotos (se necessário)
        Me.Controlador_Produtos.Controlador_Fotos.Remove_Foto(Indice)

        Dim Foto_Source_Antigo As Object = Me.Controlador_Produtos.Controlador_Fotos.Foto_Source(Indice)
        Dim Tamanho_Foto_Antigo As Object = Me.Controlador_Produtos.Controlador_Fotos.Foto_Tamanho(Indice)

        '-------> Abrir o dialogo para escolher o novo arquivo de imagem.
        Dim Tam As Object = Nothing
        Me.Controlador_Produtos.Controlador_Fotos.Foto_Tamanho(Indice) = Tam
        Dim Im As Object = Nothing
        Me.Controlador_Produtos.Controlador_Fotos.Foto_Source(Indice) = Im
        Dim Confirmou_Foto As Boolean
        Confirmou_Foto = Await Me.Controlador_Produtos.Controlador_Fotos.Escolher_Foto(Indice)
        ' On cancel the kept source and size go back and the slot is not reloaded. On confirm,
        ' Carrega_Foto shows whatever Foto_Source now holds for the index.
        If Confirmou_Foto = False Then
            Me.Controlador_Produtos.Controlador_Fotos.Foto_Tamanho(Indice) = Tamanho_Foto_Antigo
            Me.Controlador_Produtos.Controlador_Fotos.Foto_Source(Indice) = Foto_Source_Antigo
            Exit Sub
        End If

        '-------> Colocar a foto nova no campo imagem.
        Me.Carrega_Foto(Indice)
    End Sub

    ''' <summary>
    ''' Each banner has a Desce/Sobe pair that shares one flag. A call that matches the current
    ''' state returns early, so the storyboard never replays. FindResource throws if the named
    ''' storyboard key is missing.
    ''' </summary>
    Public Sub Desce_Bloqueado_Mov()
        If Me._Bloqueado_Mov_Abaixado Then Exit Sub

        Dim LookStory As New Storyboard
        LookStory = Me.FindResource("Desce_Bloqueado_Movimento")
        LookStory.Begin()

        Me._Bloqueado_Mov_Abaixado = True

    End Sub
    Public Sub Sobe_Bloqueado_Mov()
        If Not Me._Bloqueado_Mov_Abaixado Then Exit Sub

        Dim LookStory As New Storyboard
        LookStory = Me.FindResource("Sobe_Bloqueado_Movimento")
        LookStory.Begin()

        Me._Bloqueado_Mov_Abaixado = False

    End Sub
    Public Sub Desce_Bloqueado_Venda()
        If Me._Bloqueado_Venda_Abaixado Then Exit Sub

        Dim LookStory As New Storyboard
        LookStory = Me.FindResource("Desce_Bloqueado_Venda")
        LookStory.Begin()

        Me._Bloqueado_Venda_Abaixado = True
    End Sub
    Public Sub Sobe_Bloqueado_Venda()
        If Not Me._Bloqueado_Venda_Abaixado Then Exit Sub

        Dim LookStory As New Storyboard
        LookStory = Me.FindResource("Sobe_Bloqueado_Venda")
        LookStory.Begin()

        Me._Bloqueado_Venda_Abaixado = False
    End Sub
    Public Sub Desce_Inativo()
        If Me._Inativo_Abaixado Then Exit Sub

        Dim LookStory As New Storyboard
        LookStory = Me.FindResource("Desce_Inativo")
        LookStory.Begin()

        Me._Inativo_Abaixado = True
    End Sub
    Public Sub Sobe_Inativo()
        If Not Me._Inativo_Abaixado Then Exit Sub

        Dim LookStory As New Storyboard
        LookStory = Me.FindResource("Sobe_Inativo")
        LookStory.Begin()

        Me._Inativo_Abaixado = False
    End Sub
    ''' <summary>
    ''' Each Remove_Tela_* method hides its child screen with Ocultar_Tela and passes a focus
    ''' callback to it. It then logs the close, using the row being edited at that moment.
    ''' </summary>
    Public Sub Remove_Tela_Alterar_Codigo()
        Modulo_Animacoes.Ocultar_Tela(Me._Tela_Altera_Codigo, 300, 0, True, AddressOf FocusFirstFieldOnOpen)
        Me.Grava_Log("Fechou a tela Alterar Código - " & Me.Titulo_Log, Funcoes_Util_Dados.Tipo_Log.Aviso)

    End Sub
    Public Sub Remove_Tela_Configurar()
        ' The "Configuracao" change notice is sent before the settings screen hides, so bindings
        ' see the new configuration.
        Me.Controlador_Produtos.Envia_Propriedade_Alterada("Configuracao")
        Modulo_Animacoes.Ocultar_Tela(Me._Tela_Configura, 300, 0, True, AddressOf FocusFirstFieldOnReset)
        Me.Grava_Log("Fechou a tela de configurações", Funcoes_Util_Dados.Tipo_Log.Informacao)
    End Sub
    Public Sub Remove_Tela_Ultimas_Movimentacoes()
        Modulo_Animacoes.Ocultar_Tela(Me._Tela_Ultimas_Movimentacoes, 300, 0, True, AddressOf FocusFirstFieldOnCancel)
        Me.Grava_Log("Fechou a tela Ultimas Movimentações - " & Me.Titulo_Log, Funcoes_Util_Dados.Tipo_Log.Informacao)
    End Sub

    Public Sub Remove_Tela_Estoque_Inicial()
        ' This screen hides with 200 ms, where the other child screens use 300 ms.
        Modulo_Animacoes.Ocultar_Tela(Me._Tela_Estoque_Inicial, 200, 0, True, AddressOf FocusFirstFieldOnNew)
        Me.Grava_Log("Fechou a tela Estoque Inicial Movimentações - " & Me.Titulo_Log, Funcoes_Util_Dados.Tipo_Log.Informacao)
    End Sub
    ''' <summary>
    ''' The icon is made visible before its opacity is animated to 1. Retira_PostIt_Dt_Cadastro
    ''' starts the fade to 0 and collapses the icon right away.
    ''' </summary>
    Private Sub Coloca_PostIt_Dt_Cadastro()
        Me.Icone_Data_Cadastro.Visibility = Windows.Visibility.Visible
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Icone_Data_Cadastro, -1, 1, 100, 100)
    End Sub
    Private Sub Retira_PostIt_Dt_Cadastro()
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Icone_Data_Cadastro, -1, 0, 100, 0)
        Me.Icone_Data_Cadastro.Visibility = Windows.Visibility.Collapsed

    End Sub
    ''' <summary>
    ''' The stock icon appears only when all four checks pass. The user needs
    ''' PODE_VER_ESTOQUE_DE_PRODUTO and one of the two stock display settings. The row must not be a
    ''' service, and its Ordem must not be 0. For example, permission with MOSTRAR_ESTOQUE_FILIAL on
    ''' and a service row exits, leaving the icon as it was.
    ''' </summary>
    Private Sub Coloca_PostIt_Estoque()
        If Me.Controlador_Produtos.Controlador_Permissoes.PODE_VER_ESTOQUE_DE_PRODUTO Then
            If Not (Me.Controlador_Produtos.Configuracao.MOSTRAR_ESTOQUE_FILIAL Or Me.Controlador_Produtos.Configuracao.MOSTRAR_ESTOQUE_TODAS) Then Exit Sub
            If Me.Controlador_Produtos.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico_s_Prestado_s) Then Exit Sub
            If Me.Controlador_Produtos.Linha.Ordem = 0 Then Exit Sub
            Me.Icone_Estoque.Visibility = Windows.Visibility.Visible
            JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Icone_Estoque, -1, 1, 100, 100)
        End If
    End Sub
    Private Sub Retira_PostIt_Estoque()
        ' Guarded by the same permission as Coloca_PostIt_Estoque, which only ever shows the icon
        ' under that permission.
        If Me.Controlador_Produtos.Controlador_Permissoes.PODE_VER_ESTOQUE_DE_PRODUTO Then
            JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Me.Icone_Estoque, -1, 0, 100, 0)
            Me.Icone_Estoque.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Opens the screen embedded in a host grid instead of as a window. It sets
    ''' Abriu_Sem_Tela_Busca, binds DataContext to Controlador_Produtos, hides the window buttons,
    ''' side search and delete button, and stores Menu_Pai.
    ''' </summary>
    Public Sub Exibir_Sem_Tela_Busca(ByVal Container As Grid, ByVal Container_Desabilitar As Grid, Optional ByVal Visibilidade_Botao_Novo As Visibility = Windows.Visibility.Collapsed, Optional ByVal Mostrar_Fechar As Boolean = True, Optional ByVal Visibilidade_Botao_Voltar As Visibility = Windows.Visibility.Collapsed, Optional Padding As System.Windows.Thickness? = Nothing, Optional ByVal Fazer_Novo As Boolean = True, Optional Menu_Pai As JaltaRioControls.JaltaRioMenu_Principal = Nothing)
        Me.Abriu_Sem_Tela_Busca = True
        Me.Configura(Nothing)

        Me.DataContext = Me.Controlador_Produtos
        Me.Botoes_Controle_Tela.Mostrar_Chanfro = False
        Me.Botoes_Controle_Tela.Mostra_Fechar = Mostrar_Fechar
        Me.Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Me.Botoes_Controle_Tela.Mostra_Minimizar = False
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        Me.Busca_Lateral.Visibility = Windows.Visibility.Hidden

        Me.B_Apagar.Visibility = Windows.Visibility.Collapsed
        Me.B_Novo.Visibility = Visibilidade_Botao_Novo

        Me._Menu_Pai = Menu_Pai

        Me.B_Voltar.Visibility = Visibilidade_Botao_Voltar
        ' The Voltar caption and ESC tooltip are set only when the button is shown.
        If Visibilidade_Botao_Voltar = Windows.Visibility.Visible Then
            Me.B_Voltar.Content = ("Voltar")
            Me.B_Voltar.ToolTip = "ESC"
        End If
        Me.B_Gravar.Margin = New Thickness(0, 0, 0, 0)

        Me.MinHeight = 500
        Me.MinWidth = 880

        ' With no Padding given the screen gets 5 on every side. MinHeight and MinWidth above are
        ' fixed at 500 and 880.
        If Not Padding.HasValue Then
            Me.Padding = New Thickness(5)
        Else
            Me.Padding = Padding
        End If

        ' Without both grids the screen is configured but never shown. Novo runs inside the
        ' display callback, and only when Fazer_Novo is True.
        If Container IsNot Nothing And Container_Desabilitar IsNot Nothing Then
            Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 200, 0, True,
                                         Sub()
                                             If Fazer_Novo Then Me.Novo()
                                         End Sub, Nothing, True)
        End If
    End Sub
    Private Sub Focar_Primeiro_Campo()
        ' Moves focus to the next focusable element after this control in tab order.
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub
    ''' <summary>
    ''' The source record is looked up by Ordem in a separate data object. When it is not found, a
    ''' dialog opens and nothing is copied.
    ''' </summary>
    Private Sub Copia_Registro_ProdServ(ByVal Ordem As String)
        Dim Copiar_De As New S9Classe_Dados(Of Prod_Serv)(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        If Not Copiar_De.Acha1(Function(F As Prod_Serv) F.Ordem = Ordem) Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "Não foi possível encontrar o registro do produto " & Ordem, , , False, , Tamanhos_Dialogo_Modal.AUTOMATICO, , , AddressOf FocusFirstFieldOnDelete)
            Exit Sub
        End If

        ' Field values go into the row being edited, with the names Ordem, Nome and Codigo passed
        ' to Transfere_Dados. The copy stays in memory: B_Gravar is enabled and the dialog reminds
        ' the user to save.
        Objetos.Transfere_Dados(Copiar_De.Linha,
                                Me.Controlador_Produtos.Linha,
                                New String() {"Ordem", "Nome", "Codigo"})
        Me.Controlador_Produtos.Envia_Propriedade_Detalhes(True)
        Me.B_Gravar.IsEnabled = True
        '-----------------------
        Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Dados copiados", "Os dados foram copiados, não se esqueça de gravar.", , , False, , Tamanhos_Dialogo_Modal.AUTOMATICO, , Me.Slider_Menu, AddressOf FocusFirstFieldOnRefresh)

    End Sub
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)
        ' Each entry is tied to the Ordem and Nome of the current row and to the current branch's
        ' Ordem.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.ProdutoServico, Me.Tela_Enum, Tipo, , Descricao, Me.Controlador_Produtos.Linha.Ordem, ,
                     Me.Controlador_Produtos.Linha.Nome, Ambiente.Filial_Atual.Instancia.Ordem)

    End Sub

    Private Sub _Controlador_Produtos_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _Controlador_Produtos.PropertyChanged
        ' A new row marks the photos as not loaded, so they are not taken as belonging to the
        ' previous product.
        If e.PropertyName = "Linha" Then
            Me._Fotos_Carregadas = False
        End If

    End Sub
    Private Sub B_Apagar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click
        ' A new confirmation screen is built on each click. Its Confirmou_Exclusao event is wired
        ' to DeleteCurrentProduct.
        Dim Tela_Cconfirmar_Apagar As New Tela_Confirmar_Apagar
        AddHandler Tela_Cconfirmar_Apagar.Confirmou_Exclusao, AddressOf Me.DeleteCurrentProduct
        Tela_Cconfirmar_Apagar.Mostar(Me.Tela_Raiz, Me.Tela_Em_Si, "Prod_Serv", Me.B_Apagar, True)
    End Sub
    Private Function Confirma_Cancelar_Alteracoes() As Boolean
        ' Typed prices count as pending when any row in the price list has Nova above 0; for
        ' example, one row with Nova 12.5 triggers the question. The answer defaults to "Não".
        If Me.Controlador_Produtos.Controlador_Precos IsNot Nothing AndAlso Me.Controlador_Produtos.Controlador_Precos.Lista_Tem_Registros AndAlso Me.Controlador_Produtos.Controlador_Precos.Lista.Cast(Of View_Prod_Serv_Altera_Preco).Any(Function(F) F.Nova > 0) Then
            Select Case Dialogo_Modal.Mostrar("Atenção", "Os preços digitados ainda não foram alterados. Deseja sair assim mesmo?", Me.B_Gravar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")
                Case "Não"
                    ' "Não" opens the price panel at its save button and cancels leaving. "Sim"
                    ' falls through to the general unsaved-changes check.
                    Me.Slider_Menu.Seleciona_UserControl(Me._UC_Precos, Me._UC_Precos.B_Gravar_Precos)
                    Return False
            End Select

        End If
        Return Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?")

    End Function

    Private _Aguarda As S9_Funcoes.Aguarda_Processo

    ''' <summary>Runs a long job of the register (e.g. a copy to every product) behind a wait overlay over the screen.</summary>
    Public ReadOnly Property Aguarda As S9_Funcoes.Aguarda_Processo
        Get
            ' Built on first access from Tela_Raiz and Tela_Em_Si, then reused for every later
            ' job.
            If _Aguarda Is Nothing Then _Aguarda = New S9_Funcoes.Aguarda_Processo(Tela_Raiz, Tela_Em_Si)
            Return _Aguarda
        End Get
    End Property

End Class
