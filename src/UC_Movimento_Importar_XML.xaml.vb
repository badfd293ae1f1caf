' Runs the screen that imports an XML file into an entry movement. The user picks a file, pairs
' each XML product with a registered product in a second grid, and confirms to run the import. The
' constructor snapshots the current movement and fiscal-document lines, and Fechar copies them
' back when the screen closes. Pairing starts from a row's text box (LostFocus, the Up key or the
' magnifier) or from its buttons and menus, goes through the grade, edition, lot and serial
' pickers, and ends in Adiciona_Novo_Item; the shared _Buscando_Prod_Serv flag keeps LostFocus
' quiet while a picker is open. Saving runs through B_Gravar_Click and Gravar, and the two grids
' keep their vertical scroll in step.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Excecao
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Utilitarios_Dados

''' <summary>
''' PropertyChanged is raised only through Envia_Propriedade_Alterada; the screen's bindings go to
''' Controlador_Movimento, which the constructor sets as DataContext.
''' </summary>
Public Class UC_Movimento_Importar_XML
    Implements INotifyPropertyChanged

#Region "Eventos"

    ''' <summary>
    ''' Raised only inside the hide-animation callback of Fechar, so listeners see the screen hidden
    ''' and both snapshots already copied back.
    ''' </summary>
    Public Event Fechou_Tela()
    ''' <summary>
    ''' Raised only after Gravar has run the import without an exception and the hide animation has
    ''' finished; a cancelled warning or a caught exception never raises it.
    ''' </summary>
    Public Event Confirmou()

#End Region

#Region "Variáveis"

    ''' <summary>
    ''' Snapshot of the movement line, taken in the constructor before any import; Fechar copies it
    ''' back over Controlador_Movimento.Linha.
    ''' </summary>
    Private _Linha_Movimento_Anterior As Movimento
    ''' <summary>
    ''' Snapshot of the fiscal-document line, with the same role; Fechar restores it onto
    ''' Controlador_Documentos_Fiscais.Linha.
    ''' </summary>
    Private _Linha_Movimento_Documentos_Fiscais_Anterior As Movimento_Documentos_Fiscais

    ''' <summary>
    ''' Spinner shared by Insere_Espera_Circular and Remove_Espera_Circular; Remove hides whatever
    ''' instance this field holds, so it must follow an Insere.
    ''' </summary>
    Private _Espera_Circular_Importar As Espera_Circular

    ''' <summary>
    ''' One-shot skip for PART_Elemento_LostFocus. It is set when an incomplete-code notice is
    ''' shown, so the focus loss that the notice causes does not search again; the next LostFocus
    ''' clears it and exits.
    ''' </summary>
    Private _Desabilitar_Lost_Focus As Boolean

    ''' <summary>
    ''' True while a grade, edition, lot, serial or advanced-search picker is open for a row, and
    ''' PART_Elemento_LostFocus does nothing while it is set. Each picker's selection, cancel or
    ''' close handler resets it.
    ''' </summary>
    Private _Buscando_Prod_Serv As Boolean = False

    ''' <summary>
    ''' Movement controller given by the caller; it is also the DataContext, so the XAML binds to it
    ''' and to its Controlador_Importacao_XML.
    ''' </summary>
    Private _Controlador_Movimento As Classe_Movimento

    ''' <summary>
    ''' Parent entry screen. It supplies the permission to open the import configuration and the
    ''' Menu_Pai passed to the product form.
    ''' </summary>
    Private _Tela_Pai As Tela_Movimento_Entrada

    ''' <summary>
    ''' Replaced by a new search screen on each magnifier click in PART_Elemento_Clicou_Lupa.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv_Avancada As Tela_Busca_ProdServ_Avancada

    ''' <summary>
    ''' Scroll viewers of the two grids, read from their PART_Scroll in the Loaded handler; the
    ''' ScrollChanged handlers mirror each other through them.
    ''' </summary>
    Private WithEvents _Scroll_Produtos As JaltaRioDataGridScrollViewer
    Private WithEvents _Scroll_Produtos_Encontrados As JaltaRioDataGridScrollViewer
    ''' <summary>
    ''' Guard against an echo loop: it is set while one grid pushes its offset to the other, so the
    ''' other grid's ScrollChanged exits at once.
    ''' </summary>
    Private _Alterando_Scroll As Boolean

    Private _Menu_Aberto As Boolean = False

#End Region


#Region "Propriedades"

    Public ReadOnly Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

#End Region


#Region "Construtor"

    ''' <summary>
    ''' Order matters here. Import data is cleared first, then the two snapshots are taken into new
    ''' objects that are separate from the controller's lines, and only then does the DataContext
    ''' point at the controller.
    ''' </summary>
    Public Sub New(ByVal Controlador As Classe_Movimento, Tela_Pai As Tela_Movimento_Entrada)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione os inicializadores de componentes após a chamada InitializeComponent().
        _Controlador_Movimento = Controlador

        'Chama comando para limpar as informações da tabela de Movimento_Documentos_Fiscais
        _Controlador_Movimento.Controlador_Importacao_XML.Limpar(True)

        'Busca informações da Linha de Movimento Antes
        _Linha_Movimento_Anterior = New Movimento

        'Busca informações da Linha de Movimento_Documentos_Fiscais Antes
        _Linha_Movimento_Documentos_Fiscais_Anterior = New Movimento_Documentos_Fiscais

        'Transfere informações antes da inclusão de cód. e nome do detalhe de movimento
        Objetos.Transfere_Dados(Of Movimento, Movimento)(_Controlador_Movimento.Linha, _Linha_Movimento_Anterior, Nothing, Nothing, True)
        Objetos.Transfere_Dados(Of Movimento_Documentos_Fiscais, Movimento_Documentos_Fiscais)(_Controlador_Movimento.Controlador_Documentos_Fiscais.Linha, _Linha_Movimento_Documentos_Fiscais_Anterior, Nothing, Nothing, True)

        _Tela_Pai = Tela_Pai

        ' Configuração do DataContext (Application VS MVVM)
        Me.DataContext = Controlador_Movimento

    End Sub

#End Region

#Region "Funções"

    ''' <summary>
    ''' Creates a new non-focusable spinner over Tela_Em_Si inside Tela_Raiz and takes it out of the
    ''' tab order, so it never takes focus from the screen beneath it.
    ''' </summary>
    Private Sub Insere_Espera_Circular()

        _Espera_Circular_Importar = New Espera_Circular With {.Focusable = False, .IsTabStop = False}

        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Importar, Me.Tela_Raiz, Me.Tela_Em_Si, False, 200)

    End Sub

    ''' <summary>
    ''' Hides the spinner held in _Espera_Circular_Importar and passes Callback_Retorno, when given,
    ''' to Ocultar_Tela to run after hiding.
    ''' </summary>
    Private Sub Remove_Espera_Circular(Optional ByVal Callback_Retorno As S9_Funcoes.Animacoes.Opacidade_CallBack = Nothing)

        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Importar, 200, 0, True, Callback_Retorno)

    End Sub

    ''' <summary>
    ''' Asks before discarding paired products, then lets the user choose a single .xml file; a
    ''' cancelled dialog or an empty file name leaves the current path and grids untouched.
    ''' </summary>
    Private Sub B_Pesquisa_Click(sender As Object, e As RoutedEventArgs) Handles B_Pesquisa.Click

        'Verifica se existem Alterações
        If Not Verifica_Se_Existem_Alteracoes() Then Exit Sub

        'Define uma variável de OpenFileDialog para buscar o caminho onde queira abrir o XML
        Dim Variavel_xml As Forms.OpenFileDialog
        Variavel_xml = New Forms.OpenFileDialog With {.Multiselect = False,
                                                      .Filter = "Documento XML (.xml)|*.xml"}

        'Jogando variável de OpenDialogbox na variavel de Busca de Arquivo
        If Not Variavel_xml.ShowDialog = Forms.DialogResult.Cancel Then
            ' Only a non-empty path reaches the controller, and Importar_XML then loads whatever
            ' Caminho_Arquivo holds.
            If Variavel_xml.FileName <> String.Empty Then
                Controlador_Movimento.Controlador_Importacao_XML.Caminho_Arquivo = Variavel_xml.FileName
                'Chama Importação de XML
                Importar_XML()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads the file named by Controlador_Importacao_XML.Caminho_Arquivo; both B_Pesquisa_Click
    ''' and B_Abrir_Xml_Click route here.
    ''' </summary>
    Private Async Sub Importar_XML()

        Controlador_Movimento.Controlador_Importacao_XML.Carregar_Arquivo_XML()

    End Sub

    ''' <summary>
    ''' Handles the options menu. Only MENU_CONFIGURAR_TELA is acted on, and any other menu name
    ''' falls through with no effect.
    ''' </summary>
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs)

        'Define o item clicado com base no menu que foi selecionado
        Select Case Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

            Case "MENU_CONFIGURAR_TELA"
                ' A user without permission gets a notice that names their Apelido, and the
                ' configuration screen is never created.
                If Not _Tela_Pai.Permite_Configurar_Importacao_XML Then
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", dlg:=B_Limpar)
                    Exit Sub
                End If

                ' The configuration screen receives this control as Tela_Pai, and focus moves to
                ' its B_Voltar only after the display animation has finished.
                Dim Tela As New Tela_Confirguracoes_Importar_XML
                Tela.Tela_Pai = Me
                Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, CallBack_Concluido:=Sub()
                                                                                                               'Seta foco VOLTAR
                                                                                                               Tela.B_Voltar.Focus()
                                                                                                           End Sub)

        End Select

    End Sub

    Private Sub B_Abrir_Xml_Click(sender As Object, e As RoutedEventArgs) Handles B_Abrir_Xml.Click

        Importar_XML()

    End Sub

    ''' <summary>
    ''' Escape also arrives here through the KeyDown handler when B_Voltar is enabled.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Fechar()

    End Sub

    ''' <summary>
    ''' Reverses the constructor. After the change check passes, it empties the item list, clears
    ''' the import data and copies both snapshots back, in that order, before hiding. If the user
    ''' answers Não, nothing is reset and the screen stays open.
    ''' </summary>
    Private Sub Fechar()

        'Verifica se existem Alterações
        If Not Verifica_Se_Existem_Alteracoes() Then Exit Sub

        'Limpa grid de produtos
        Controlador_Movimento.Controlador_Itens.Nova_Linha()

        'Limpando a Caminho do XML
        Controlador_Movimento.Controlador_Importacao_XML.Limpar(True)

        'Retorna as informações de Movimento para que deixa de poder alterar o código do Funcionário do detalhe
        Objetos.Transfere_Dados(Of Movimento, Movimento)(_Linha_Movimento_Anterior, _Controlador_Movimento.Linha, Nothing, Nothing, False)

        'Retorna as informações de Movimento_Documentos_Fiscais para limpá-lo
        Objetos.Transfere_Dados(Of Movimento_Documentos_Fiscais, Movimento_Documentos_Fiscais)(_Linha_Movimento_Documentos_Fiscais_Anterior, Controlador_Movimento.Controlador_Documentos_Fiscais.Linha, Nothing, Nothing, False)

        ' Fechou_Tela fires inside the animation callback, after the control is hidden.
        Modulo_Animacoes.Ocultar_Tela(Me, CallBack_Concluido:=Sub()
                                                                  RaiseEvent Fechou_Tela()
                                                              End Sub)

    End Sub

    Private Sub B_Limpar_Click() Handles B_Limpar.Click

        Limpar()

    End Sub

    ''' <summary>
    ''' Resets the screen for a new file without closing it: the header grid is enabled, B_Gravar is
    ''' disabled and focus returns to the path box. The movement snapshots are not restored here;
    ''' only Fechar restores them.
    ''' </summary>
    Private Sub Limpar(Optional ByVal Verificar_Alteracoes As Boolean = True)

        If Verificar_Alteracoes Then
            If Not Verifica_Se_Existem_Alteracoes() Then Exit Sub
        End If

        Funcoes.Limpa_Mensagens_Erro(Me)
        Habilita_Desabilita_Caminho(True)

        'Limpar arquivo XML
        Controlador_Movimento.Controlador_Importacao_XML.Limpar(True)

        Caminho_Arquivo.Focus()

    End Sub

    ''' <summary>
    ''' Returns False only when the paired-products grid has rows and the user answers Não, the
    ''' default choice. With 0 rows it returns True without showing a dialog.
    ''' </summary>
    Private Function Verifica_Se_Existem_Alteracoes() As Boolean
        If Me.Datagrid_Produtos_Encontrados.Items.Count > 0 Then
            If Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?",
                                     Me.B_Limpar,
                                     New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                     Padrao_e_Canto:="Não") = "Não" Then

                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' VB keeps this Static per control instance. A click opens a new help popup only when none
    ''' exists yet or the last one is closing, so repeated clicks never stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Importar_XML_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Importar_XML.MouseUp
        Static _importHelpPanel As Ajuda_Importar_Xml_Movimento

        If _importHelpPanel Is Nothing OrElse _importHelpPanel.Situacao = JaltaRioPopup_Situacao.Fechando Then

            _importHelpPanel = New Ajuda_Importar_Xml_Movimento
            _importHelpPanel.Mostrar(Me, Me.B_Ajuda_Importar_XML)

        End If
    End Sub

    ''' <summary>
    ''' The Static flag lets the scroll hookup run only once per instance. Without it, a second
    ''' Loaded would attach both ScrollChanged handlers again and mirror every scroll twice.
    ''' </summary>
    Private Sub UC_Movimento_Importar_XML_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static _dispatchPending As Boolean = False

        If _dispatchPending Then Exit Sub
        _dispatchPending = True

        ' Queued at ApplicationIdle, after work waiting at higher priority, before PART_Scroll is
        ' read from both grids and focus goes to the path box.
        Me.Dispatcher.BeginInvoke(Sub()
                                      _Scroll_Produtos = DataGrid_Produtos_XML.PART_Scroll
                                      _Scroll_Produtos_Encontrados = Datagrid_Produtos_Encontrados.PART_Scroll
                                      AddHandler _Scroll_Produtos.ScrollChanged, AddressOf DataGrid_Produtos_XML_ScrollChanged
                                      AddHandler _Scroll_Produtos_Encontrados.ScrollChanged, AddressOf Datagrid_Produtos_Encontrados_ScrollChanged
                                      Caminho_Arquivo.Focus()
                                  End Sub, System.Windows.Threading.DispatcherPriority.ApplicationIdle)
    End Sub

    ''' <summary>
    ''' Handled is preset to True so the three shortcut keys stop here, and Case Else hands every
    ''' other key back to normal routing. Each shortcut acts only when its button is enabled, so a
    ''' disabled button also disables its key.
    ''' </summary>
    Private Sub UC_Movimento_Importar_XML_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Caso normal, considera que não foi clicada nenhuma tecla
        e.Handled = True
        'Verifica qual a tecla que foi clicada
        Select Case e.Key

            Case Key.F2
                If Me.B_Gravar.IsEnabled Then
                    B_Gravar.Gravar(False)
                End If

            Case Key.F5
                If Me.B_Limpar.IsEnabled Then
                    B_Limpar_Click()
                End If

            Case Key.Escape
                If Me.B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

#Region "Gravação dos XML"

    ''' <summary>
    ''' Ocorreu_Erro is set before any branch and never cleared, so every return hands B_Gravar the
    ''' flag as True. The import itself is driven by Gravar, either at once or later from the
    ''' sellers screen.
    ''' </summary>
    Private Sub B_Gravar_Click(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        e.Ocorreu_Erro = True

        ' For a DEV operation with no first seller (Valor_Salvar Nothing or 0), the sellers screen
        ' opens and Gravar runs only when that screen raises Confirmado; if it never does, nothing
        ' is imported.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = "DEV" Then
            If Controlador_Movimento.Controlador_Importacao_XML.Detalhe_Vendedor1.Valor_Salvar Is Nothing OrElse Controlador_Movimento.Controlador_Importacao_XML.Detalhe_Vendedor1.Valor_Salvar = 0 Then
                Dim _Tela_Vendedores As New UC_Movimento_Importar_XML_Vendedores(Controlador_Movimento.Controlador_Importacao_XML)

                AddHandler _Tela_Vendedores.Confirmado, Sub()
                                                            Gravar()
                                                        End Sub

                Modulo_Animacoes.Exibir_Tela(_Tela_Vendedores, Tela_Raiz, Tela_Em_Si, True)

                Exit Sub    'na primeira passada deve sair sem fazer nada, vendo que não existe o Vendedor Cadastrado na entrada da NF
            End If
        End If

        Gravar()

    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: shop-product validation, a tax-class warning the user may
    ''' cancel, a CFOP notice that cannot cancel, the import, a services notice, the seller reset
    ''' and then the close. An exception thrown before the close leaves the screen open with a
    ''' dialog.
    ''' </summary>
    Private Sub Gravar()

        Dim Prod_Sem_CFOP, Prod_Sem_Imposto, Aviso As String

        'Validação dos CFOPs da Empresa
        Try

            'Rotina para validar Produtos sem corresponder Produto de Shop
            Controlador_Movimento.Controlador_Importacao_XML.Validar_Produtos_Shop()

            ' An empty result means every product has a tax class; any other text goes word for
            ' word into the warning.
            Prod_Sem_Imposto = Controlador_Movimento.Controlador_Importacao_XML.Verifica_Classe_Imposto_Produtos()

            'Verifica se tem algum produto sem classe de imposto cadastrada
            If Prod_Sem_Imposto <> "" Then
                Aviso = "Classe de Impostos não cadastrada para os seguintes produtos: " & vbCrLf & vbCrLf
                Aviso += Prod_Sem_Imposto & vbCrLf & vbCrLf
                Aviso += "As informações de PIS e Cofins não serão importadas corretamente e os valores deverão ser verificados." & vbCrLf & vbCrLf
                Aviso += "Deseja realmente continuar?"

                'Aviso dos produtos sem classe de imposto
                If Dialogo_Modal_Com_Scroll.Mostrar("Atenção", Aviso, B_Gravar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não") = "Não" Then
                    B_Gravar.Focus()
                    Exit Sub
                End If

            End If

            ' Unlike the tax-class check, this one only informs: its dialog has a single Ok and
            ' the import goes ahead afterwards.
            Prod_Sem_CFOP = Controlador_Movimento.Controlador_Importacao_XML.Verifica_CFOP_Produtos


            'Verifica se tem algum produto sem cfop cadastrado
            If Prod_Sem_CFOP <> "" Then
                Aviso = "Não foi encontrado CFOP para os seguintes produtos:" & vbCrLf & vbCrLf
                Aviso += Prod_Sem_CFOP
                'Aviso dos produtos sem CFOP da Empresa
                Dialogo_Modal_Com_Scroll.Mostrar("Atenção", Aviso, B_Gravar, {"Ok"}, {"Estilo_Botao_Busca"}, False, "Ok")
            End If

            'Vai para importar o XML
            Controlador_Movimento.Controlador_Importacao_XML.Realiza_Importacao()

            ' Services are counted after the import has run; any service item brings a notice that
            ' the invoice total will differ, and the import already done stays in place.
            If Controlador_Movimento.Controlador_Importacao_XML.NFe_Serializada.Controlador_Movimento.Controlador_Itens.Lista_Servicos_Sem_Excluidos_Tipo.Count > 0 Then
                Dim Aviso_Servico As String
                Aviso_Servico = "Este XML possui serviços, os quais não serão importados, deixando o Total da NF divergente em relação aos produtos importados." & vbCrLf & vbCrLf
                Aviso_Servico += "Para corrigir este Total utilize a tela Informações de Importação, no menu Outros da tela de Entradas."
                Dialogo_Modal.Mostrar("Atenção", Aviso_Servico, B_Gravar, {"Ok"}, {"Estilo_Botao_Apagar"}, False, "Ok")
            End If

            'Limpa os campos dos Vendedores de Entrada e Devolução
            Controlador_Movimento.Controlador_Importacao_XML.Detalhe_Vendedor1.Inicializar()
            Controlador_Movimento.Controlador_Importacao_XML.Detalhe_Vendedor2.Inicializar()

            'Chama comando que deve fechar de forma correta
            Modulo_Animacoes.Ocultar_Tela(Me, CallBack_Concluido:=Sub()
                                                                      RaiseEvent Confirmou()
                                                                  End Sub)

        Catch ex_Campo_Obrigatorio_Branco As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' A blank required field is shown as an Atenção notice and any other exception as
            ' Erro; in both cases focus goes back to the paired-products grid.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex_Campo_Obrigatorio_Branco.Message, dlg:=Datagrid_Produtos_Encontrados)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, dlg:=Datagrid_Produtos_Encontrados)
        End Try

    End Sub

    ''' <summary>
    ''' True enables the header grid and disables B_Gravar, and False does the reverse, so the two
    ''' are never enabled at the same time.
    ''' </summary>
    Private Sub Habilita_Desabilita_Caminho(ByVal Desabilitar As Boolean)

        Grid_Cabecalho.IsEnabled = Desabilitar
        B_Gravar.IsEnabled = Not Desabilitar

    End Sub

#End Region

#Region "Busca e Edita produtos"

    ''' <summary>
    ''' Opens the lot screen for an item from outside this control, without setting the picker flag
    ''' or a return-focus target. A quantity of zero or less gets a notice, and an item that is not
    ''' Lote is ignored without a message.
    ''' </summary>
    Public Sub Mostrar_Lotes(ByVal Item_Atual As Movimento_Item, ByVal Somente_Leitura As Boolean)

        If Item_Atual.Quantidade <= 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Digite a quantidade para definir os lotes.")
            Exit Sub
        End If

        If Item_Atual.Linha_Banco_Dados.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote) Then Exit Sub

        ' Rebuilt on every call from the lot entries of every other item in Lista_Tipo; the item
        ' itself is skipped by reference, not by value.
        Item_Atual.Controlador_Movimento_Item_Lote.Lista_Utilizados.Clear()
        For Each Item As Movimento_Item In _Controlador_Movimento.Controlador_Itens.Lista_Tipo
            If Item Is Item_Atual Then Continue For
            Observable.AddRange(Item_Atual.Controlador_Movimento_Item_Lote.Lista_Utilizados, Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote)
        Next

        Dim Tela As New ProdServLoteDetail(Nothing, False)

        Tela.Somente_Leitura = Somente_Leitura
        Tela.Item_Atual = Item_Atual

        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True)

        ' The handler is attached after the screen is shown; on Concluido, focus goes back to the
        ' paired-products grid.
        AddHandler Tela.Concluido, Sub()
                                       Datagrid_Produtos_Encontrados.Focus()
                                   End Sub

    End Sub

    ''' <summary>
    ''' Serial counterpart of Mostrar_Lotes. A Nothing item or an item that is not Serie returns at
    ''' once, and there is no quantity check here.
    ''' </summary>
    Public Sub Mostrar_Series(ByVal Item_Atual As Movimento_Item, ByVal Somente_Leitura As Boolean)

        Dim _Item_Atual = Item_Atual
        If _Item_Atual Is Nothing Then Exit Sub
        If _Item_Atual.Linha_Banco_Dados.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie) Then Exit Sub

        ' Same rebuild as for lots, gathering the serial entries of all other items into this
        ' item's list.
        Item_Atual.Controlador_Movimento_Item_Serie.Lista_Utilizados.Clear()
        For Each Item As Movimento_Item In _Controlador_Movimento.Controlador_Itens.Lista_Tipo
            If Item Is Item_Atual Then Continue For
            Observable.AddRange(Item_Atual.Controlador_Movimento_Item_Serie.Lista_Utilizados, Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie)
        Next

        Dim Tela As New UC_Detalhe_Prod_Serv_Serie(Item_Atual, False, Nothing, True)

        Tela.Somente_Leitura = Somente_Leitura

        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True)

        AddHandler Tela.Concluido, Sub()
                                       Datagrid_Produtos_Encontrados.Focus()
                                   End Sub

    End Sub

#Region "Editar e Adicionar itens a Grid"

    ''' <summary>
    ''' Opens the product registration form over this screen to create or edit the product paired
    ''' with a row. Without Pesquisar permission on Prod_Serv, the method returns before the form is
    ''' built, and any exception ends in an Erro dialog.
    ''' </summary>
    Private Sub Adicionar_Editar_Item(ByVal Controlador As Classe_View_Movimento_Prod_Serv_Importacao_Xml, ByVal Editar As Boolean)

        Try

            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Prod_Serv", Seguranca.Classe_Segurancas.Tipo_Funcao.Pesquisar, Datagrid_Produtos_Encontrados) Then Exit Sub

            Dim _Tela As New Tela_ProdServ

            ' When the form saves a product, a question dialog is queued on the form's own root at
            ' Render priority, instead of being shown inside the Gravou_Prod call.
            AddHandler _Tela.Gravou_Prod, Sub(Prod_Serv As Prod_Serv)
                                              Dispatcher.BeginInvoke(Sub()
                                                                         Dim Dialogo_Retorno As New Dialogo(_Tela.Tela_Raiz, _Tela.Tela_Em_Si, "Atenção", "Deseja retornar para a tela anterior?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")
                                                                     End Sub, System.Windows.Threading.DispatcherPriority.Render)
                                          End Sub

            AddHandler _Tela.Fechou_Tela, Sub()
                                          End Sub
            ' X is the uniform margin given to Exibir_Sem_Tela_Busca as New Thickness(X).
            Dim X = 5.0

            _Tela.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_Em_Si, Visibility.Collapsed, False, Visibility.Visible, New Thickness(X), False, _Tela_Pai.Menu_Pai)
            ' Height and width are fixed after the form is displayed.
            _Tela.Height = 532
            _Tela.Width = 908

            ' Edit mode loads the row's product only when its code is real, meaning neither empty
            ' nor "0", and then locks the code field. For example, code "0" skips this branch and
            ' falls into the prefill branch instead.
            If Editar AndAlso Controlador IsNot Nothing AndAlso Controlador.Selecionado IsNot Nothing AndAlso CType(Controlador.Selecionado, Movimento_Item).Linha_Banco_Dados.Codigo <> "" AndAlso CType(Controlador.Selecionado, Movimento_Item).Linha_Banco_Dados.Codigo <> "0" Then
                _Tela.Controlador_Produtos.Acha1(CType(Controlador.Selecionado, Movimento_Item).Linha_Banco_Dados.Codigo, False)
                _Tela.UC_Cadastrais.Codigo.IsEnabled = False
            ElseIf Ambiente.Sistema.Instancia.Versao_ACP_Rodando <> Ambiente.Versao_Shop.Grafica Then
                ' When the running version is not Grafica, a new product is prefilled from the XML
                ' product whose Codigo equals the row's Codigo_Original; with no match, nothing is
                ' prefilled.
                Dim Prod_Ped = (From F In Controlador_Movimento.Controlador_Importacao_XML.Lista_Produtos_XML Where F.Codigo = Controlador.Codigo_Original).FirstOrDefault

                If Prod_Ped IsNot Nothing Then
                    _Tela.Controlador_Produtos.Nova_Linha(False)
                    Using Db = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                        ' The XML code is copied only when no registered product already uses it,
                        ' while the name is copied either way. Example: if XML code 123 is already
                        ' registered, the code Nova_Linha set stays and only the name is filled.
                        If Not Db.Set(Of Prod_Serv)().Any(Function(F) F.Codigo = Prod_Ped.Codigo) Then _Tela.Controlador_Produtos.Linha.Codigo = Prod_Ped.Codigo
                        _Tela.Controlador_Produtos.Linha.Nome = Prod_Ped.Nome
                        ' The sale unit is matched by its name. A match sets its Ordem on both the
                        ' line and the unit detail; with no match, the unit stays as Nova_Linha
                        ' left it.
                        Dim Unidades = (From Linha_Dados In Db.Set(Of Unidades_Venda)() Where Linha_Dados.Nome = Prod_Ped.Nome_Unidade_Venda)
                        Dim Unidade As Unidades_Venda = Unidades.FirstOrDefault
                        If Unidade IsNot Nothing Then
                            _Tela.Controlador_Produtos.Linha.Ordem_Unidade_Venda = Unidade.Ordem
                            _Tela.Controlador_Produtos.Detalhe_Unidade_Venda.Valor_Salvar = Unidade.Ordem
                            _Tela.Controlador_Produtos.Envia_Propriedade_Detalhes(False)
                        End If
                    End Using
                End If
            End If

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, dlg:=Datagrid_Produtos_Encontrados)
        End Try

    End Sub

#End Region

#Region "Buttons e Menus"

    ''' <summary>
    ''' Row type button. Its Content holds the type code, compared with the Grade, Edicao, Serie and
    ''' Lote codes, and any other content does nothing. Grade has an empty branch because variants
    ''' are chosen through the grade menu or the Up key, yet the quantity update below still runs
    ''' for every click.
    ''' </summary>
    Private Sub B_Acao_Produto_Click(sender As Object, e As RoutedEventArgs)
        'Se o tipo do sender não for um botão, não faz nada
        If TypeOf e.OriginalSource IsNot JaltaRioButton Then Exit Sub

        'Define uma variável de controlador de produto baseado na enviada
        Dim _Controlador As New Classe_View_Movimento_Prod_Serv_Importacao_Xml

        'Define um elemento como o elemento enviado (Button)
        Dim _Elemento As JaltaRioButton = e.OriginalSource

        'Pega o controlador do elemento
        _Controlador = CType(_Elemento.DataContext, Classe_View_Movimento_Prod_Serv_Importacao_Xml)

        'Transfere os dados
        Dim Prod_Serv As New Prod_Serv With {.Ordem = _Controlador.Selecionado.Linha_Banco_Dados.Ordem_Prod_Serv,
                                             .Codigo = _Controlador.Selecionado.Linha_Banco_Dados.Codigo,
                                             .Nome = _Controlador.Selecionado.Linha_Banco_Dados.Nome}

        'Atualiza qtd. importada lida quanto a multiplicação
        Controlador_Movimento.Controlador_Importacao_XML.Atualiza_Quantidade_Multiplicado_Caixas_Com(_Controlador)

        'Filtra pelo tipo do produto, sendo que se for tipo 1 = Produtos com Grades, 2 = Serie, 3 = Lote, 4 = Produtos Normais
        Select Case _Elemento.Content

                'Se achou Grade, não faz nada
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade)

            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Edicao)

                ' The edition picker searches with the row's paired code, not with the text typed
                ' in the box.
                Tela_Edicao(_Controlador, Prod_Serv, _Controlador.Selecionado.Linha_Banco_Dados.Codigo, _Elemento)

                'Se achou Serie, demonstrar o detalhe que define Series
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie)

                'Define que a tela de pesquisa foi clicada
                Tela_Series(_Controlador.Selecionado, False, _Elemento)

            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)

                'Define que a tela de pesquisa foi clicada
                Tela_Lotes(_Controlador.Selecionado, False, _Elemento)

        End Select

    End Sub


    ''' <summary>
    ''' Row context menu. The upper-cased Header must be MENU_ADICIONAR_PRODUTO or
    ''' MENU_EDITAR_PRODUTO; both open the product form and differ only in the Editar flag.
    ''' </summary>
    Private Sub Menu_Item_Click(sender As Object, e As RoutedEventArgs)

        'Se o tipo do sender não for um item de menu, não faz nada
        If TypeOf e.OriginalSource IsNot JaltaRioMenuItem Then Exit Sub

        'Define um elemento como o elemento enviado (MenuItem)
        Dim _Elemento As JaltaRioMenuItem = e.OriginalSource

        'Pega o controlador do elemento
        Dim _Controlador As Classe_View_Movimento_Prod_Serv_Importacao_Xml = CType(_Elemento.DataContext, Classe_View_Movimento_Prod_Serv_Importacao_Xml)

        Dim Menu_Clicado As String = e.OriginalSource.Header.ToString.ToUpper

        'Define o item clicado com base no menu que foi selecionado
        Select Case Menu_Clicado

            Case "MENU_ADICIONAR_PRODUTO"
                Adicionar_Editar_Item(_Controlador, False)

            Case "MENU_EDITAR_PRODUTO"
                Adicionar_Editar_Item(_Controlador, True)

        End Select

    End Sub

    ''' <summary>
    ''' Grade menu for a row. The decimal-place check runs before the choice is read, so when
    ''' Verifica_Quantidade_Casas returns True even MENU_LIMPAR_GRADES is refused.
    ''' </summary>
    Private Sub Menu_Click(sender As Object, e As RoutedEventArgs)

        'Se o tipo do sender não for um item de menu, não faz nada
        If TypeOf e.OriginalSource IsNot JaltaRioMenuItem Then Exit Sub

        'Define uma variável de controlador de produto baseado na enviada
        Dim _Controlador As New Classe_View_Movimento_Prod_Serv_Importacao_Xml

        'Define um elemento como o elemento enviado (MenuItem)
        Dim _Elemento As JaltaRioMenuItem = e.OriginalSource

        'Pega o controlador do elemento
        _Controlador = CType(_Elemento.DataContext, Classe_View_Movimento_Prod_Serv_Importacao_Xml)

        'Transfere os dados
        Dim Prod_Serv As New Prod_Serv With {.Ordem = _Controlador.Selecionado.Linha_Banco_Dados.Ordem_Prod_Serv,
                                             .Codigo = _Controlador.Selecionado.Linha_Banco_Dados.Codigo,
                                             .Nome = _Controlador.Selecionado.Linha_Banco_Dados.Nome,
                                             .Qtde_Fracionada_Casas_Decimais = _Controlador.Selecionado.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais,
                                             .Preco_Fracionado_Casas_Decimais = _Controlador.Selecionado.Linha_Banco_Dados.Preco_Fracionado_Casas_Decimais}

        'Atualiza qtd. importada lida quanto a multiplicação
        Controlador_Movimento.Controlador_Importacao_XML.Atualiza_Quantidade_Multiplicado_Caixas_Com(_Controlador)

        Dim Menu_Clicado As String = e.OriginalSource.Header.ToString.ToUpper

        If Controlador_Movimento.Controlador_Importacao_XML.Verifica_Quantidade_Casas(_Controlador.Selecionado.Linha_Banco_Dados.Ordem_Prod_Serv, _Controlador.Selecionado.Linha_Banco_Dados.Quantidade) = True Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O Produto do XML tem mais Casas Decimais que o produto que tentou selecionar." & vbCrLf & "Para continuar é preciso configurar o produto de acordo com o que será importado no xml.", dlg:=Datagrid_Produtos_Encontrados)
            Exit Sub
        End If

        'Define o item clicado com base no menu que foi selecionado
        Select Case Menu_Clicado

            ' One variant goes to the single-grade picker, several go to the multi-grade screen,
            ' and MENU_LIMPAR_GRADES empties the list.
            Case "MENU_APENAS_UMA_GRADE"
                Tela_Grade(_Controlador, Prod_Serv, _Controlador.Selecionado.Linha_Banco_Dados.Codigo, _Elemento)

            Case "MENU_VARIAS_GRADES"
                Tela_Varias_Grades(_Controlador, Prod_Serv, _Controlador.Selecionado.Linha_Banco_Dados.Codigo, _Elemento)

            Case "MENU_LIMPAR_GRADES"
                Limpar_Varias_Grades(_Controlador, Prod_Serv, _Controlador.Selecionado.Linha_Banco_Dados.Codigo, _Elemento)

        End Select


    End Sub

#End Region

#Region "BuscarProduto"

    ''' <summary>
    '''  Limpa as grades de um elemento
    ''' </summary>
    ''' <param name="Classe"></param>
    ''' <param name="Prod_Serv"></param>
    ''' <param name="Texto_Pesquisa"></param>
    ''' <param name="Retorno_Foco"></param>
    ''' <remarks></remarks>
    Private Sub Limpar_Varias_Grades(ByVal Classe As Classe_View_Movimento_Prod_Serv_Importacao_Xml, ByVal Prod_Serv As Prod_Serv, ByVal Texto_Pesquisa As String, ByVal Retorno_Foco As Object)

        ' A new empty collection is assigned; the previous collection object is not cleared.
        Classe.Grades = New ObservableCollection(Of View_Movimento_Prod_Serv)

    End Sub

    ''' <summary>
    ''' Pairs a row from the text typed in its product box when that box loses focus. Three gates
    ''' come first: the one-shot _Desabilitar_Lost_Focus skip, an open picker, and a source that is
    ''' not a JaltaRioTextBox.
    ''' </summary>
    Private Sub PART_Elemento_LostFocus(sender As Object, e As RoutedEventArgs)

        'Se estava buscando um produto, então não fazer nada
        If _Desabilitar_Lost_Focus Then
            _Desabilitar_Lost_Focus = False ' Se é um Textbox normal, aqui é definido como TRUE para que não faça pesquisas desnecessárias
            Exit Sub
        End If

        If _Buscando_Prod_Serv Then Exit Sub

        'Se o tipo do sender não for uma caixinha de texto, não faz nada
        If TypeOf e.OriginalSource IsNot JaltaRioTextBox Then Exit Sub

        'Define uma variável de controlador de produto baseado na enviada
        Dim _Controlador As New Classe_View_Movimento_Prod_Serv_Importacao_Xml

        'Define um elemento como o elemento enviado (TextBox)
        With CType(e.OriginalSource, JaltaRioTextBox)

            'Pega o controlador do elemento
            _Controlador = CType(.DataContext, Classe_View_Movimento_Prod_Serv_Importacao_Xml)

            'Limpa mensagem de atenção do elemento
            _Controlador.Selecionado.Mensagem_Atencao = ""

        End With


        Dim Linha_Localizada As Funcoes_Util_Dados.Retorno_Encontra_Produto
        'Vai ao database e verifica se o dado que está sendo digitado existe no mesmo
        Dim Texto_Produto As String = CType(e.OriginalSource, JaltaRioTextBox).Text

        Try
            Linha_Localizada = Controlador_Movimento.Controlador_Importacao_XML.Pesquisa_Produto(Texto_Produto)
            ' A found product pairs the row with all its colour, size and edition fields. Nothing
            ' puts an empty item in Selecionado, so unknown text unpairs the row instead of
            ' keeping the previous product.
            If Linha_Localizada IsNot Nothing Then 'Alterado para poder adicionar Codigos do Shop com Tabela Temporária de Produtos do Shop
                Adiciona_Novo_Item(_Controlador, Linha_Localizada.Ordem, Linha_Localizada.Codigo, Linha_Localizada.Nome, Linha_Localizada.Tipo, Linha_Localizada.Ordem_Cor, Linha_Localizada.Cor, Linha_Localizada.Nome_Cor, Linha_Localizada.Ordem_Tamanho, Linha_Localizada.Tamanho, Linha_Localizada.Nome_Tamanho, Linha_Localizada.Ordem_Edicao, Linha_Localizada.Edicao, Linha_Localizada.Nome_Edicao, Linha_Localizada.Qtde_Fracionada_Casas_Decimais)
            Else
                _Controlador.Selecionado = New Movimento_Item_Importacao_XML(Controlador_Movimento.Controlador_Itens)
            End If

            'Verifica se encontrou alguma exceção de achar as grades do produto
        Catch ex_Codigo_Incompleto_Edicao As Excecoes.Movimento.Codigo_Incompleto_Edicao
            ' An incomplete edition code still pairs the product, typed as Edicao and keeping the
            ' typed text as its code. The user can then choose the edition with the type button or
            ' the Up key.
            Adiciona_Novo_Item(_Controlador, ex_Codigo_Incompleto_Edicao.Ordem_Prod_Serv, Texto_Produto, ex_Codigo_Incompleto_Edicao.Nome_Prod_Serv, Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Edicao))
            _Controlador.Selecionado.Mensagem_Atencao = ex_Codigo_Incompleto_Edicao.Message
            ' Set so that the focus loss caused by the dialog below does not search again for the
            ' same incomplete code.
            _Desabilitar_Lost_Focus = True
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex_Codigo_Incompleto_Edicao.Message, dlg:=CType(e.OriginalSource, JaltaRioTextBox))
        Catch ex_Codigo_Incompleto_Grade As Excecoes.Movimento.Codigo_Incompleto_Grade
            ' Same handling as an incomplete edition code, with the row typed as Grade; the
            ' variant is then chosen with the Up key or the grade menu.
            Adiciona_Novo_Item(_Controlador, ex_Codigo_Incompleto_Grade.Ordem_Prod_Serv, Texto_Produto, ex_Codigo_Incompleto_Grade.Nome_Prod_Serv, Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade))
            _Controlador.Selecionado.Mensagem_Atencao = ex_Codigo_Incompleto_Grade.Message
            _Desabilitar_Lost_Focus = True
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex_Codigo_Incompleto_Grade.Message, dlg:=CType(e.OriginalSource, JaltaRioTextBox))
        Catch ex As Exception
            ' Any other failure is shown as Erro, and _Desabilitar_Lost_Focus keeps its value.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, dlg:=CType(e.OriginalSource, JaltaRioTextBox))
        End Try


    End Sub

    ''' <summary>
    ''' Runs in the tunnelling phase, before the text box and the grid handle the key, and only
    ''' text-box sources are considered.
    ''' </summary>
    Private Sub Datagrid_Produtos_Encontrados_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Datagrid_Produtos_Encontrados.PreviewKeyDown

        Try
            'Se o tipo do sender não for uma caixinha de texto, não faz nada
            If TypeOf e.OriginalSource IsNot JaltaRioTextBox Then Exit Sub

            'Define uma variável de controlador de produto baseado na enviada
            Dim _Controlador As New Classe_View_Movimento_Prod_Serv_Importacao_Xml

            'Define um elemento como o elemento enviado (TextBox)
            Dim _Elemento As JaltaRioTextBox = e.OriginalSource

            'Pega o controlador do elemento
            _Controlador = CType(_Elemento.DataContext, Classe_View_Movimento_Prod_Serv_Importacao_Xml)

            ' Up on a Grade or Edicao row opens the variant or edition picker instead of moving
            ' the selection. e.Handled stops the grid from also moving. Other types keep normal
            ' navigation.
            If e.Key = Key.Up Then
                ' The type comes from the product paired with the row, not from the text now in
                ' the box.
                Dim Drive As View_Movimento_Prod_Serv = _Controlador.Selecionado.Linha_Banco_Dados
                If Drive.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade) Then

                    ' Set before the picker opens so that any LostFocus while it is open does
                    ' nothing.
                    _Buscando_Prod_Serv = True
                    e.Handled = True

                    Dim Prod_Serv As Prod_Serv = New Prod_Serv With {.Ordem = Drive.Ordem_Prod_Serv,
                                                                     .Codigo = Drive.Codigo,
                                                                     .Nome = Drive.Nome}

                    ' The picker searches with the box's current text, which may differ from the
                    ' paired code.
                    Tela_Grade(_Controlador, Prod_Serv, _Elemento.Text, _Elemento)


                ElseIf Drive.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Edicao) Then

                    _Buscando_Prod_Serv = True
                    e.Handled = True

                    Dim Prod_Serv As Prod_Serv = New Prod_Serv With {.Ordem = Drive.Ordem_Prod_Serv,
                                                                     .Codigo = Drive.Codigo,
                                                                     .Nome = Drive.Nome}

                    Tela_Edicao(_Controlador, Prod_Serv, _Elemento.Text, _Elemento)

                End If

            End If

        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, dlg:=Datagrid_Produtos_Encontrados)
        End Try


    End Sub

    ''' <summary>
    ''' The flag is set first so that a LostFocus while the search screen is open does nothing. A
    ''' cancel clears it; a selection leaves clearing to Rotina_Verifica_Produto.
    ''' </summary>
    Private Sub PART_Elemento_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs)

        _Buscando_Prod_Serv = True

        Try

            Dim _Controlador As New Classe_View_Movimento_Prod_Serv_Importacao_Xml
            Dim _elemento As JaltaRioTextBox = e.OriginalSource

            _Controlador = CType(_elemento.DataContext, Classe_View_Movimento_Prod_Serv_Importacao_Xml)

            _elemento.Mensagem_Atencao = ""
            _elemento.Mensagem_Erro = ""

            Me._Pesquisa_Prod_Serv_Avancada = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Todos, True, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", "", True, New UC_Texto_Adicional_Busca_Avancada_2, False)

            _Pesquisa_Prod_Serv_Avancada.UC_Botoes_Adicionais.Visibility = Visibility.Visible

            With _Pesquisa_Prod_Serv_Avancada.Controlador.Controlador_Filtro_Busca_Avancada
                .Tipo_Servico = False
                .Permitir_Servico = True
            End With

            _Pesquisa_Prod_Serv_Avancada.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Datagrid_Produtos_Encontrados, _elemento.Text, New Thickness(30, 25, 30, 25), _elemento, False, False, True, 0)

            ' Attached after Abrir_Selecao. A cancel only clears the flag, while a selection
            ' copies the chosen row into a new Prod_Serv and passes it to Rotina_Verifica_Produto.
            AddHandler _Pesquisa_Prod_Serv_Avancada.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv)
                                                                           If Cancelado Then
                                                                               _Buscando_Prod_Serv = False
                                                                               Exit Sub
                                                                           End If

                                                                           Dim Prod_Serv_Selecionado As New Prod_Serv
                                                                           Objetos.Transfere_Dados(Of Prod_Serv, Prod_Serv)(Entidade_Selecionada.Linha_Banco_Dados, Prod_Serv_Selecionado, Nothing, Nothing, False)
                                                                           Rotina_Verifica_Produto(_Controlador, Prod_Serv_Selecionado)
                                                                       End Sub

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, dlg:=Datagrid_Produtos_Encontrados)

        End Try


    End Sub

    ''' <summary>
    ''' Moves keyboard focus one step forward in tab order, starting from the paired-products grid.
    ''' </summary>
    Public Sub Setar_Foco_Item_Grid()
        Datagrid_Produtos_Encontrados.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))


    End Sub

    ''' <summary>
    ''' Pairs Classe, the row that was searched, with a product picked in the advanced search, after
    ''' first setting its selection through Seta_Selecionado_Item_Numero_Ou_Primeiro(0).
    ''' </summary>
    Public Sub Rotina_Verifica_Produto(ByVal Classe As Classe_View_Movimento_Prod_Serv_Importacao_Xml, ByVal Prod_Serv As Prod_Serv)

        Classe.Seta_Selecionado_Item_Numero_Ou_Primeiro(0)

        ' An Edicao product still needs an edition, so the edition picker opens and the flag stays set
        ' until it resolves. Other types are paired directly with no colour, size or edition.
        If Prod_Serv.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Edicao) Then
            Tela_Edicao(Classe, Prod_Serv, Prod_Serv.Codigo, Datagrid_Produtos_Encontrados)
        Else
            Adiciona_Novo_Item(Classe, Prod_Serv.Ordem, Prod_Serv.Codigo, Prod_Serv.Nome, Prod_Serv.Tipo, 0, "", "", 0, "", "", 0, "", "", Prod_Serv.Qtde_Fracionada_Casas_Decimais)
            _Buscando_Prod_Serv = False
        End If

    End Sub


    ''' <summary>
    ''' Builds a new import item and hands it to the row's Adiciona_Ou_Seleciona_Novo_Item. A call
    ''' with Ordem 0, an empty Codigo and an empty Nome adds nothing and reselects the last added
    ''' item instead.
    ''' </summary>
    Private Sub Adiciona_Novo_Item(ByVal Classe As Classe_View_Movimento_Prod_Serv_Importacao_Xml, ByVal Ordem As Integer, ByVal Codigo As String, ByVal Nome As String, ByVal Tipo As String, Optional Ordem_Cor As Integer = 0, Optional Codigo_Cor As String = "", Optional Nome_Cor As String = "", Optional Ordem_Tamanho As Integer = 0, Optional Codigo_Tamanho As String = "", Optional Nome_Tamanho As String = "", Optional Ordem_Edicao As Integer = 0, Optional Codigo_Edicao As String = "", Optional Nome_Edicao As String = "", Optional Quantidade_Casas_Decimais As Integer = 0)

        Dim Movimento_Prod_Serv_Importacao_Xml As Movimento_Item_Importacao_XML

        If Ordem = 0 AndAlso Codigo = "" AndAlso Nome = "" Then

            Classe.Seta_Selecionado_Ultimo_Adicionado()
            Exit Sub

        End If

        Movimento_Prod_Serv_Importacao_Xml = New Movimento_Item_Importacao_XML(Controlador_Movimento.Controlador_Itens)

        Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Codigo = Codigo
        Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Ordem_Prod_Serv = Ordem
        Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Nome = Nome
        Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Tipo = Tipo

        ' Optional fields are copied only when they differ from their defaults, so 0 and empty
        ' strings keep whatever the new item starts with; for example, a plain product passed with
        ' Ordem_Cor 0 gets no colour order from this method.
        If Ordem_Cor <> 0 Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Ordem_Cor = Ordem_Cor
        End If

        If Codigo_Cor <> "" Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Codigo_Cor = Codigo_Cor
        End If

        If Nome_Cor <> "" Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Nome_Cor = Nome_Cor
        End If
        If Ordem_Tamanho <> 0 Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Ordem_Tamanho = Ordem_Tamanho
        End If

        If Codigo_Tamanho <> "" Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Codigo_Tamanho = Codigo_Tamanho
        End If

        If Nome_Tamanho <> "" Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Nome_Tamanho = Nome_Tamanho
        End If
        If Ordem_Edicao <> 0 Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Ordem_Edicao = Ordem_Edicao
        End If

        If Codigo_Edicao <> "" Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Codigo_Edicao = Codigo_Edicao
        End If

        If Nome_Edicao <> "" Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Nome_Edicao = Nome_Edicao
        End If

        If Quantidade_Casas_Decimais <> 0 Then
            Movimento_Prod_Serv_Importacao_Xml.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais = Quantidade_Casas_Decimais
        End If

        Classe.Adiciona_Ou_Seleciona_Novo_Item(Movimento_Prod_Serv_Importacao_Xml)

    End Sub


    ''' <summary>
    ''' Copies the XML grid's vertical offset onto the paired grid so both lists stay row-aligned.
    ''' Example: scrolling the XML grid to 120 sets 120 on the other grid, whose own ScrollChanged
    ''' then meets the guard or finds the offsets equal and exits. The zero-offset, zero-change case
    ''' is skipped so a freshly loaded grid does not move the other.
    ''' </summary>
    Private Sub DataGrid_Produtos_XML_ScrollChanged(sender As Object, e As ScrollChangedEventArgs)

        'Verifica se está alterando o scroll, sendo que se estiver, não faz nada
        If _Alterando_Scroll Then Exit Sub

        'Verifica se o offset do Viewport (vertical) é == Op outro Offset da Tela == 0 então não faz nada, sendo que a segunda opção evita que movimente ao carregar a tela
        If DirectCast(Datagrid_Produtos_Encontrados.PART_Scroll, ScrollViewer).VerticalOffset = e.VerticalOffset Or
           (e.VerticalOffset = 0 AndAlso e.VerticalChange = 0) Then Exit Sub

        ' Set around the call so that a ScrollChanged raised at once by the other grid is ignored.
        _Alterando_Scroll = True

        'Monta um novo offset na outra tela (Datagrid Produtos Encontrados) com base no Evento na Grid de Produtos Enviados do XML
        Datagrid_Produtos_Encontrados.PART_Scroll.MyVerticalScrollBar.Seta_Valor_Offset_Vertical(e.VerticalOffset)

        _Alterando_Scroll = False

    End Sub

    ''' <summary>
    ''' Reverse direction of DataGrid_Produtos_XML_ScrollChanged, with the same guard and the same
    ''' early exits.
    ''' </summary>
    Private Sub Datagrid_Produtos_Encontrados_ScrollChanged(sender As Object, e As ScrollChangedEventArgs)

        'Verifica se está alterando o scroll, sendo que se estiver, não faz nada
        If _Alterando_Scroll Then Exit Sub

        'Verifica se o offset do Viewport (vertical) é == Op outro Offset da Tela == 0 então não faz nada, sendo que a segunda opção evita que movimente ao carregar a tela
        If DirectCast(DataGrid_Produtos_XML.PART_Scroll, ScrollViewer).VerticalOffset = e.VerticalOffset Or
           (e.VerticalOffset = 0 AndAlso e.VerticalChange = 0) Then Exit Sub

        _Alterando_Scroll = True

        'Monta um novo offset na outra tela (Grid de Produtos do XML) com base no Evento na Grid de Produtos Encontrados
        DataGrid_Produtos_XML.PART_Scroll.MyVerticalScrollBar.Seta_Valor_Offset_Vertical(e.VerticalOffset)

        _Alterando_Scroll = False


    End Sub

#Region "Telas"

    ''' <summary>
    ''' Opens the edition picker for a row, searching with Texto_Pesquisa, and keeps
    ''' _Buscando_Prod_Serv set until an edition is chosen or the window closes.
    ''' </summary>
    Private Sub Tela_Edicao(ByVal Classe As Classe_View_Movimento_Prod_Serv_Importacao_Xml, ByVal Prod_Serv As Prod_Serv, ByVal Texto_Pesquisa As String, ByVal Retorno_Foco As Object)

        _Buscando_Prod_Serv = True
        Dim Tela_edição As New Tela_Busca_Produtos_Edicao(Tela_Raiz, Tela_Em_Si, Datagrid_Produtos_Encontrados, Texto_Pesquisa, Datagrid_Produtos_Encontrados, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento)

        ' A Nothing selection leaves the row unchanged and the flag set until Fechou_Janela. A
        ' chosen edition pairs the product as type Edicao, using the full edition code.
        AddHandler Tela_edição.Selecionou_Edicao, Sub(View)
                                                      If View IsNot Nothing Then
                                                          Adiciona_Novo_Item(Classe, Prod_Serv.Ordem, Prod_Serv.Codigo, Prod_Serv.Nome, Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Edicao), 0, "", "", 0, "", "", View.Ordem, View.Codigo_Edicao_Completo, View.Nome)
                                                          _Buscando_Prod_Serv = False
                                                      End If
                                                  End Sub
        AddHandler Tela_edição.Fechou_Janela, Sub()
                                                  _Buscando_Prod_Serv = False
                                              End Sub
    End Sub

    ''' <summary>
    ''' Single-variant picker: a chosen colour and size pair the row as type Grade. Unlike the
    ''' edition picker, it clears the flag even when the selection is Nothing.
    ''' </summary>
    Private Sub Tela_Grade(ByVal Classe As Classe_View_Movimento_Prod_Serv_Importacao_Xml, ByVal Prod_Serv As Prod_Serv, ByVal Texto_Pesquisa As String, ByVal Retorno_Foco As Object)

        _Buscando_Prod_Serv = True
        Dim Tela_Busca_Grade As New Tela_Busca_Produtos_Grade(Tela_Raiz, Tela_Em_Si, Datagrid_Produtos_Encontrados, Texto_Pesquisa, Datagrid_Produtos_Encontrados, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento)

        AddHandler Tela_Busca_Grade.Selecionou_Grade, Sub(View)
                                                          If View IsNot Nothing Then
                                                              ' Any multi-grade list is dropped first, so a row
                                                              ' holds either one variant or a grade list, never
                                                              ' both from this path.
                                                              Classe.Grades = New ObservableCollection(Of View_Movimento_Prod_Serv)
                                                              Adiciona_Novo_Item(Classe, Prod_Serv.Ordem, Prod_Serv.Codigo, Prod_Serv.Nome, Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade), View.Ordem_Cor, View.Codigo_Cor, View.Nome_Cor, View.Ordem_Tamanho, View.Codigo_Tamanho, View.Nome_Tamanho)
                                                          End If

                                                          _Buscando_Prod_Serv = False
                                                      End Sub

        AddHandler Tela_Busca_Grade.Fechou_Janela, Sub()
                                                       _Buscando_Prod_Serv = False
                                                   End Sub

    End Sub

    ''' <summary>
    ''' Multi-grade screen for a row; it does not set _Buscando_Prod_Serv itself but clears it when
    ''' the window closes.
    ''' </summary>
    Private Sub Tela_Varias_Grades(ByVal Classe As Classe_View_Movimento_Prod_Serv_Importacao_Xml, ByVal Prod_Serv As Prod_Serv, ByVal Texto_Pesquisa As String, ByVal Retorno_Foco As Object)

        Dim Tela_Grade As New DesignerHostControl(Tela_Raiz, Tela_Em_Si, Classe, Prod_Serv)

        AddHandler Tela_Grade.Terminou_Selecao, Sub(Lista_Produtos_Grade As ObservableCollection(Of View_Movimento_Prod_Serv))

                                                    ' Count is used as a Boolean. Any non-zero count
                                                    ' stores the list and blanks the single colour and
                                                    ' size on the selected item, while an empty list
                                                    ' leaves the row unchanged.
                                                    If Lista_Produtos_Grade.Count Then
                                                        'Seta a coleção de grades dentro da propriedade
                                                        Classe.Grades = Lista_Produtos_Grade

                                                        'Seta o Tipo e Selecionado com campos que não existem na tabela dos Lotes e Serie -> Para usar como Auxiliares
                                                        Classe.Selecionado.Linha_Banco_Dados.Ordem_Cor = 0
                                                        Classe.Selecionado.Linha_Banco_Dados.Ordem_Tamanho = 0
                                                        Classe.Selecionado.Linha_Banco_Dados.Codigo_Cor = ""
                                                        Classe.Selecionado.Linha_Banco_Dados.Codigo_Tamanho = ""
                                                    End If

                                                End Sub

        AddHandler Tela_Grade.Fechou_Janela, Sub()
                                                 _Buscando_Prod_Serv = False
                                             End Sub


    End Sub

    ''' <summary>
    ''' Lot screen opened from the row type button. Like Mostrar_Lotes, but it sets the picker flag,
    ''' marks the screen with Tela_Entrada and returns focus to Retorno_Foco. A quantity of zero or
    ''' less, or a type other than Lote, opens nothing and leaves the flag untouched.
    ''' </summary>
    Public Sub Tela_Lotes(ByVal Item_Atual As Movimento_Item, ByVal Somente_Leitura As Boolean, Retorno_Foco As Object)

        If Item_Atual.Quantidade <= 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Digite a quantidade para definir os lotes.")
            Exit Sub
        End If

        If Item_Atual.Linha_Banco_Dados.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote) Then Exit Sub

        _Buscando_Prod_Serv = True

        Item_Atual.Controlador_Movimento_Item_Lote.Lista_Utilizados.Clear()
        For Each Item As Movimento_Item In _Controlador_Movimento.Controlador_Itens.Lista_Tipo
            If Item Is Item_Atual Then Continue For
            Observable.AddRange(Item_Atual.Controlador_Movimento_Item_Lote.Lista_Utilizados, Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote)
        Next

        Dim Tela As New ProdServLoteDetail(CType(Retorno_Foco, Control), True)
        Tela.Somente_Leitura = Somente_Leitura
        Tela.Tela_Entrada = True

        Tela.Item_Atual = Item_Atual

        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True)

        ' Both Concluido and Cancelou clear the flag; only Concluido moves focus back to the
        ' control that opened the screen.
        AddHandler Tela.Concluido, Sub()
                                       Retorno_Foco.Focus()
                                       _Buscando_Prod_Serv = False
                                   End Sub
        AddHandler Tela.Cancelou, Sub()
                                      _Buscando_Prod_Serv = False
                                  End Sub
    End Sub

    ''' <summary>
    ''' Serial counterpart of Tela_Lotes, with no quantity check; a Nothing item or an item that is
    ''' not Serie returns before the flag is set.
    ''' </summary>
    Public Sub Tela_Series(ByVal Item_Atual As Movimento_Item, ByVal Somente_Leitura As Boolean, Retorno_Foco As Object)

        Dim _Item_Atual = Item_Atual
        If _Item_Atual Is Nothing Then Exit Sub
        If _Item_Atual.Linha_Banco_Dados.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie) Then Exit Sub
        _Buscando_Prod_Serv = True

        Item_Atual.Controlador_Movimento_Item_Serie.Lista_Utilizados.Clear()
        For Each Item As Movimento_Item In _Controlador_Movimento.Controlador_Itens.Lista_Tipo
            If Item Is Item_Atual Then Continue For
            Observable.AddRange(Item_Atual.Controlador_Movimento_Item_Serie.Lista_Utilizados, Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie)
        Next

        Dim Tela As New UC_Detalhe_Prod_Serv_Serie(Item_Atual, False, CType(Retorno_Foco, Control), False)
        Tela.Somente_Leitura = Somente_Leitura
        Modulo_Animacoes.Exibir_Tela(Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True)

        AddHandler Tela.Concluido, Sub()
                                       Retorno_Foco.Focus()
                                       _Buscando_Prod_Serv = False
                                   End Sub
        AddHandler Tela.Cancelou, Sub()
                                      _Buscando_Prod_Serv = False
                                  End Sub

    End Sub

#End Region

#End Region

#End Region

#End Region

#Region "Propriedades"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with the given name, and WPF bindings refresh only when the name
    ''' matches a bound property exactly.
    ''' </summary>
    Public Sub Envia_Propriedade_Alterada(ByVal Nome_Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome_Propriedade))
    End Sub

#End Region

End Class
