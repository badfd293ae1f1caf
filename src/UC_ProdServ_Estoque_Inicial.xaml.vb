' A WPF user control for entering the initial stock of the product selected on the parent product
' screen. All data goes through a controller taken from the parent's product controller, so
' Tela_Pai must be assigned before Controlador is used. The layout depends on the product type
' code: for the plain product type the grid and OK button are hidden, and for the third-party
' goods type the save and import buttons are shown. Lines entered with OK are added to the
' controller's list, which the grid shows. A DirtyChecker, started on the first Loaded event,
' enables and disables the save button. Saving goes through the save button's validation event,
' commits through the controller and then closes the screen through the parent. An Excel import
' runs on a background task and reports its results back on the UI thread.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classes
Imports S9_DirtyChecker
Imports JaltaRioControls
Imports System.Threading.Tasks
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports Microsoft.Win32
Imports JaltaRio_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports System.ComponentModel
Imports S9_Entradas
Imports S9_Utilitarios_Dados

Public Class InitialStockScreen

    Private _Espera_Circular_Estoque_Inicial As Espera_Circular

#Region "Variaveis"
    ''' <summary>
    ''' Created on the first Loaded event rather than in the constructor. It is declared WithEvents
    ''' so that its DirtyChanged event can drive the save button.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Assigned only by the Tela_Pai setter, from the parent's product controller.
    ''' </summary>
    Private WithEvents _Controlador As Classe_ProdServ_Estoque_Inicial
    Private _Tela_Pai As Tela_ProdServ
#End Region
#Region "Construtores"

    ''' <summary>
    ''' Tela_Pai must be assigned first because its setter supplies _Controlador, which the next
    ''' statements dereference.
    ''' </summary>
    Public Sub New(Tela_Pai As Tela_ProdServ)
        ' Essa chamada é requerida pelo designer.
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.Tela_Pai = Tela_Pai

        Controlador.Produto = Tela_Pai.Controlador_Produtos.Linha
        PART_Remover.DataContext = Controlador

        ' The log title uses the grandparent screen's title when there is one, and otherwise the
        ' parent's own log title.
        Tela_Pai.Grava_Log("Abriu a tela Estoque Inicial - " & If(Tela_Pai.Tela_Pai Is Nothing, Tela_Pai.Titulo_Log, Tela_Pai.Tela_Pai.Titulo), Funcoes_Util_Dados.Tipo_Log.Visualizar)

    End Sub

#End Region
#Region "Propriedades"

    Public Property Tela_Pai As Tela_ProdServ
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_ProdServ)
            _Tela_Pai = value

            ' This reads Tela_Pai inside its own setter, which works only because _Tela_Pai was
            ' assigned on the line above.
            _Controlador = Tela_Pai.Controlador_Produtos.Controlador_Estoque_Inicial

        End Set
    End Property

    Public ReadOnly Property Controlador As Classe_ProdServ_Estoque_Inicial
        Get
            Return _Controlador
        End Get
    End Property
#End Region
#Region "Métodos Privados"

    ''' <summary>
    ''' Only two type codes change the layout; any other type keeps the layout defined in XAML. The
    ''' product type shrinks the screen to 450 by 250, hides the OK button and grid, and registers
    ''' Estoque with DirtyChecker. The third-party goods type makes the screen 380 tall and shows
    ''' the save and import buttons.
    ''' </summary>
    Private Sub Formata_Tela_Tipo_Prod()
        If Controlador.Produto.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Produto) Then
            Me.Height = 250
            Me.Width = 450
            DirtyChecker.SetEnabled(Estoque, True)
            B_Ok.Visibility = Windows.Visibility.Collapsed
            DataGrid_Grade.Visibility = Windows.Visibility.Collapsed
        ElseIf Controlador.Produto.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico_Mercadorias_Terceiros) Then
            Me.Height = 380
            Check_Gerar_Etiqueta.Margin = New Thickness(171, 0, 0, 0)
            B_Gravar_Estoque_Inicial.Visibility = Windows.Visibility.Visible
            B_Importar_Estoque_Inicial.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' If there are unsaved changes, the controller's Fechar is awaited first, and the import is
    ''' abandoned when it returns False.
    ''' </summary>
    Private Async Sub Importar_Arquivo()

        If _DChecker.Dirty AndAlso Not Await Controlador.Fechar() Then Exit Sub

        Dim Tela_Abertura_Arquivo As New OpenFileDialog()
        Tela_Abertura_Arquivo.Filter = "Arquivos de Excel (.xlsx)|*.xlsx"
        If Tela_Abertura_Arquivo.ShowDialog = True Then

            Dim Diretorio_Arquivo As String = Tela_Abertura_Arquivo.FileName

            ' The wait indicator is laid over the root, and the content is disabled so it cannot
            ' be edited while the background import runs.
            Dim Espera_Circular As New Espera_Circular
            Tela_Raiz_Estoque_Inicial.Children.Add(Espera_Circular)
            Tela_Em_Si_Estoque_Inicial.IsEnabled = False

            ' The task is not awaited, so this method returns at once. The grid's dispatcher is
            ' handed to the controller, and the results come back through Dispatcher.BeginInvoke.
            Task.Factory.StartNew(Sub()
                                      ' Any exception is kept here instead of escaping the task,
                                      ' so that the UI thread can show its message.
                                      Dim Erro_Importacao As Exception = Nothing
                                      Try
                                          Controlador.Importar_Series_Arquivo(Diretorio_Arquivo, DataGrid_Grade.Dispatcher)
                                      Catch ex As Exception
                                          Erro_Importacao = ex
                                      End Try
                                      Dispatcher.BeginInvoke(Sub()

                                                                 Dim Tela_Lista_Erros As Storyboard = Nothing

                                                                 ' The error-list storyboard runs only when the
                                                                 ' import did not throw and the controller recorded
                                                                 ' per-line errors. A thrown exception is shown as a
                                                                 ' dialog instead.
                                                                 If Erro_Importacao Is Nothing AndAlso Controlador.Lista_Erros_Arquivo_Serie.Count > 0 Then
                                                                     Tela_Lista_Erros = TryFindResource("Mostra_Lista_Erros")
                                                                 End If

                                                                 If Not Tela_Lista_Erros Is Nothing Then
                                                                     Tela_Lista_Erros.Begin()
                                                                 End If

                                                                 ' The indicator is hidden and the content re-enabled
                                                                 ' whether or not the import failed.
                                                                 Modulo_Animacoes.Ocultar_Tela(Espera_Circular, 300, 0, True, Nothing, False, Nothing)
                                                                 Tela_Em_Si_Estoque_Inicial.IsEnabled = True

                                                                 If Erro_Importacao IsNot Nothing Then
                                                                     Dialogo.Exibir(Tela_Raiz_Estoque_Inicial, Tela_Em_Si_Estoque_Inicial,
                                                                                    "Atenção", Erro_Importacao.Message, Nothing, Nothing, False, "",
                                                                                    Tamanhos_Dialogo_Modal.Menor, Nothing,
                                                                                    B_Importar_Estoque_Inicial, Nothing, "", TextAlignment.Center, False, True, False)
                                                                 End If
                                                             End Sub)
                                  End Sub)

        End If

    End Sub
#End Region
#Region "Métodos Públicos"

    ''' <summary>
    ''' For the service type and the third-party goods type, unsaved work is judged by list lines
    ''' plus an enabled save button. Every other type asks DirtyChecker for confirmation. Answering
    ''' "Não", or refusing the confirmation, keeps the screen open; otherwise the parent removes it.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar_Estoque_Inicial.Click

        Dim Arr_Tipos() As String = { _
            Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico), _
            Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico_Mercadorias_Terceiros) _
            }

        If Arr_Tipos.Contains(Controlador.Produto.Tipo) Then

            If Controlador.Lista_Tipos.Count > 0 AndAlso _
                B_Gravar_Estoque_Inicial.IsEnabled Then

                If Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?",
                                      B_Gravar_Estoque_Inicial,
                                       {"Sim", "Não"}, _
                                       {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, _
                                       False, "Não", Tamanhos_Dialogo_Modal.Menor) = "Não" Then

                    Exit Sub

                End If
            End If
        ElseIf Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Estoque_Inicial, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If


        Tela_Pai.Remove_Tela_Estoque_Inicial()

    End Sub
#End Region

    ''' <summary>
    ''' Handled is set first and cleared in Case Else, so only Escape and F2 are consumed. F2 saves
    ''' only while the save button is enabled, which follows the dirty state.
    ''' </summary>
    Private Sub UC_ProdServ_Estoque_Inicial_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                B_Voltar_Click()
            Case Key.F2
                If B_Gravar_Estoque_Inicial.IsEnabled Then B_Gravar_Estoque_Inicial.Gravar(False)
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Moves the current entry into the controller's list. When a validation exception is thrown,
    ''' its Nome_Campo picks the control that receives the error text, and the dialog returns focus
    ''' to that control. If no name matches, focus goes back to B_Ok.
    ''' </summary>
    Private Sub B_Ok_Click() Handles B_Ok.Click
        Dim mensagem As String, innerBG As Control = B_Ok
        mensagem = ""

        Try
            Controlador.Colocar_Linha_Lista()

            ' After a line is added, focus moves to Serie when the type code is "S" and to Estoque
            ' otherwise, ready for the next entry.
            If Controlador.Produto.Tipo = "S" Then
                Serie.Focus()
            Else
                Estoque.Focus()
            End If

        Catch ex As Campo_Obrigatorio_Branco
            mensagem = ex.Message

            Select Case ex.Nome_Campo
                Case "Estoque"
                    innerBG = Estoque
                    Estoque.Mensagem_Erro = mensagem

                Case "Série"
                    innerBG = Serie
                    Serie.Mensagem_Erro = mensagem

                Case "Lote"
                    innerBG = Lote
                    Lote.Mensagem_Erro = mensagem

                Case "Validade"
                    innerBG = Data_Validade
                    Data_Validade.Mensagem_Erro = mensagem

                Case "Fabricação"
                    innerBG = Data_Fabricacao
                    Data_Fabricacao.Mensagem_Erro = mensagem
            End Select

            Dialogo.Exibir(Tela_Raiz_Estoque_Inicial, Tela_Em_Si_Estoque_Inicial,
                           "Atenção", mensagem, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Menor, Nothing,
                           innerBG, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Campo_Incorreto
            mensagem = ex.Message

            ' These names must match what the controller throws, and they differ from the previous
            ' block: here the name is "Fabricacao" without the accent.
            Select Case ex.Nome_Campo
                Case "Fabricacao"
                    innerBG = Data_Fabricacao
                    Data_Fabricacao.Mensagem_Erro = mensagem
                Case "Serie_Informada"
                    innerBG = Serie
                    Serie.Mensagem_Erro = mensagem
                Case "Lote_Informado"
                    innerBG = Lote
                    Lote.Mensagem_Erro = mensagem
                Case "Série"
                    innerBG = Serie
                    Serie.Mensagem_Erro = mensagem
            End Select

            Dialogo.Exibir(Tela_Raiz_Estoque_Inicial, Tela_Em_Si_Estoque_Inicial,
                           "Atenção", mensagem, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Menor, Nothing,
                           innerBG, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            mensagem = ex.Message

            ' Any other error returns focus to Estoque when it is enabled, and to Serie otherwise.
            Dialogo.Exibir(Tela_Raiz_Estoque_Inicial, Tela_Em_Si_Estoque_Inicial,
                           "Atenção", mensagem, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Menor, Nothing,
                           If(Estoque.IsEnabled, Estoque, Serie), Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub UC_ProdServ_Estoque_Inicial_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF can raise Loaded again when the control is re-added to the visual tree. This guard
        ' keeps a second DirtyChecker from being created and the layout from being reformatted.
        If _loaded Then Exit Sub
        _loaded = True

        _DChecker = New DirtyChecker
        _DChecker.Container = Tela_Raiz_Estoque_Inicial
        _DChecker.Start()

        Formata_Tela_Tipo_Prod()

        Estoque.Focus()

        ' Both the input field and the grid quantity column use the product controller's stock
        ' decimal places, unless the branch below overrides them.
        Estoque.Casas_Decimais = Tela_Pai.Controlador_Produtos.Casas_Decimais_Estoque
        Coluna_Qtde.Casas_Decimais = Tela_Pai.Controlador_Produtos.Casas_Decimais_Estoque

        If Tela_Pai.Controlador_Produtos.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico_Mercadorias_Terceiros) Then
            ' For the third-party goods type, grid columns 1 to 3 are hidden, and any error from
            ' the column lookup is ignored. Quantities become whole numbers fixed at 1, and focus
            ' moves to Serie.
            Try
                Me.DataGrid_Grade.Columns(1).Visibility = Visibility.Collapsed
                Me.DataGrid_Grade.Columns(2).Visibility = Visibility.Collapsed
                Me.DataGrid_Grade.Columns(3).Visibility = Visibility.Collapsed
            Catch ex As Exception

            End Try
            Estoque.Casas_Decimais = 0
            Coluna_Qtde.Casas_Decimais = 0
            Tela_Pai.Controlador_Produtos.Controlador_Estoque_Inicial.Linha_Tipo.Quantidade = 1
            Serie.Focus()

        ElseIf Tela_Pai.Controlador_Produtos.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then
            ' For the service type, only grid column 0 is hidden.
            Me.DataGrid_Grade.Columns(0).Visibility = Visibility.Collapsed
        End If

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Estoque_Inicial.Valida_Gravacao
        ' The flag is set before the commit starts. Efetivar_Estoque is not awaited, so this
        ' handler returns before the save completes.
        e.Ocorreu_Erro = True
        Efetivar_Estoque()
    End Sub

    ''' <summary>
    ''' The commit runs only when the controller's list has lines. In every case the method then
    ''' undoes pending changes, calls Forcar_Carregar on the checker, clears Buscou_Tipos and closes
    ''' the screen through the parent.
    ''' </summary>
    Private Async Sub Efetivar_Estoque()

        If Controlador.Lista_Tem_Registros_Tipos Then
            Await Controlador.Efetivar_Estoques_Iniciais
            DisableAfterSave()
        End If

        Controlador.Desfaz_Alteracoes()

        _DChecker.Forcar_Carregar()

        Controlador.Buscou_Tipos = False

        Me.Focus()


        Tela_Pai.Remove_Tela_Estoque_Inicial()
    End Sub

    ''' <summary>
    ''' Locks the grid, removal and import controls and restarts the checker before showing the
    ''' saved state. Efetivar_Estoque closes the screen right after this.
    ''' </summary>
    Private Sub DisableAfterSave()
        Grid_Tipos.IsEnabled = False
        PART_Remover.IsEnabled = False
        B_Importar_Estoque_Inicial.IsEnabled = False
        B_Voltar_Estoque_Inicial.Focus()
        _DChecker.Start()
        B_Gravar_Estoque_Inicial.Mostrar_Gravado()
    End Sub

    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover.Click
        ' With nothing selected, the message depends on the type. For any type other than the two
        ' checked, the dialog shows an empty message.
        If DataGrid_Grade.SelectedItems.Count = 0 Then
            Dim mensagem As String = ""
            If Controlador.Produto.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then
                mensagem = "Selecione ao menos um lote para remover."
            ElseIf Controlador.Produto.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico_Mercadorias_Terceiros) Then
                mensagem = "Selecione ao menos uma série para remover."
            End If
            Dialogo.Exibir(Tela_Raiz_Estoque_Inicial, Tela_Em_Si_Estoque_Inicial, "Remover", mensagem, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Menor, Nothing,
                           PART_Remover, Nothing, "", TextAlignment.Center, False, True, False
            )
        Else
            Dim lista As List(Of Classe_ProdServ_Estoque_Inicial_Tipos)
            ' The selection is copied first because removing items from the bound list changes
            ' SelectedItems while it would be read.
            lista = New List(Of Classe_ProdServ_Estoque_Inicial_Tipos)(DataGrid_Grade.SelectedItems.Cast(Of Classe_ProdServ_Estoque_Inicial_Tipos))

            Controlador.Remover_Item_Lista(lista)
            ' Focus stays on remove while lines remain. Otherwise it returns to the entry field
            ' for the type.
            If Controlador.Lista_Tem_Registros_Tipos Then
                PART_Remover.Focus()
            ElseIf Controlador.Produto.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico) Then
                Estoque.Focus()
            ElseIf Controlador.Produto.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico_Mercadorias_Terceiros) Then
                Serie.Focus()
            End If
        End If
    End Sub


    Private _loaded As Boolean
    Private _helpPopup As Ajuda_Estoque_Inicial_ProdServ

    Private Sub B_Ajuda_Estoque_Inicial_ProdServ_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Estoque_Inicial_ProdServ.MouseDown
        ' A new popup is created only when none exists or the last one is closed, so repeated
        ' clicks do not stack popups.
        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _helpPopup = New Ajuda_Estoque_Inicial_ProdServ
            _helpPopup.Mostrar(Me, B_Ajuda_Estoque_Inicial_ProdServ, Nothing)
        End If
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' The save button is enabled exactly while the checker reports changes.
        B_Gravar_Estoque_Inicial.IsEnabled = e.Dirty

    End Sub

    Private Sub B_Importar_Click(sender As Object, e As RoutedEventArgs) Handles B_Importar_Estoque_Inicial.Click
        _DChecker.Forcar_Carregar(True)
        Importar_Arquivo()
    End Sub

    Private Sub Data_Validade_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Validade.Data_Selecionada_Changed

        ' Choosing a validity date clears any error or warning that earlier validation left on the
        ' manufacture date.
        If Not String.IsNullOrEmpty(Data_Fabricacao.Mensagem_Erro) Then
            Data_Fabricacao.Mensagem_Erro = ""
            Data_Fabricacao.Mensagem_Atencao = ""
        End If
    End Sub

End Class
