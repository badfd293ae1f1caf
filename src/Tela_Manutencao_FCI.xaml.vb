' Code-behind for a WPF screen that looks up a product and maintains its list of FCI entries. A
' controller object is the screen's DataContext, and every handler goes through it: looking up the
' product, saving, removing the selected FCIs and clearing the fields. The product code is
' resolved when the Produto field loses focus, when the search button is pressed, or when an
' advanced product search opened from the field's magnifier returns a selection. Opening that
' search grows the screen to the search panel's minimum size, and closing it shrinks the screen
' back. Function keys mirror the buttons, removals are confirmed and logged, and the grid can be
' exported to an XLS file.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Extensoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados

''' <summary>
''' Screen class whose named controls (Produto, B_Gravar, DataGrid_Manutencao_FCI and the root and
''' inner panels) come from the XAML part.
''' </summary>
Public Class AttachableScreen
#Region "Variaveis Privadas"
    ''' <summary>
    ''' Progress indicator, replaced by a new instance on each search and each save.
    ''' </summary>
    Private _Espera_Circular_Manutencao As Espera_Circular

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler below stays wired to whichever instance
    ''' the magnifier click last assigned.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_ProdServ_Avancada
#End Region


#Region "Propriedades Publicas"
    ''' <summary>
    ''' Fixed identifier of this screen, passed to the help system when F1 is pressed.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Manutencao_de_FCI
        End Get
    End Property

    ''' <summary>
    ''' Holds the product and FCI sub-controllers and the FCI list; it is set once in the
    ''' constructor.
    ''' </summary>
    Public Property Controlador As Classe_Prod_Serv_FCI_Manutencao
#End Region

    Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        Controlador = New Classe_Prod_Serv_FCI_Manutencao
        ' XAML bindings on this screen resolve against the controller.
        Me.DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Marks the key as handled up front and resets it only in Case Else, so unlisted keys keep
    ''' routing while F1, F2, F5 and Escape stop here.
    ''' </summary>
    Private Sub Tela_Manutencao_FCI_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' F2 saves only when the save button is enabled. Focusing the button first takes
                ' focus away from the field being edited, so Produto's LostFocus lookup runs
                ' before the save.
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar_Click()
                End If
            Case Key.F5
                B_Limpar_Click()
            Case Key.Escape
                ' Escape closes the screen only while the inner content panel is enabled.
                If Tela_Em_Si_Manutencao_FCI.IsEnabled Then
                    Me.Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Manutencao_FCI_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' A Static local keeps its value between calls on this instance, so the initial focus on
        ' Produto happens only on the first Loaded, even if the control is loaded again.
        Static _ja_carregou As Boolean = False
        If _ja_carregou Then Exit Sub
        _ja_carregou = True

        Produto.Focus()
    End Sub

    Private Async Sub Pesquisar()

        _Espera_Circular_Manutencao = New Espera_Circular
        _Espera_Circular_Manutencao.Iniciar_Contagem()

        ' The sync call gets the code zero-padded to six digits (for example "42" becomes
        ' "000042"), while the lookup on the next line gets the raw text.
        S9_Sync.Sync_Produtos.verificar_atualizacao_produto_por_codigo(Produto.Text.ToString().PadLeft(6, "0"))
        If Controlador.Controlador_Produtos.Acha(Produto.Text, False) Then
            'Manutenção Básica da ordem no ProdServ
            If String.IsNullOrEmpty(Produto.Text) OrElse Produto.Text = "0" Then
                Produto.Text = Controlador.Controlador_Produtos.Linha_Alterando.Linha_Banco_Dados.Ordem
            End If

        Else
            ' A specific error message from the product controller takes precedence over the
            ' generic "not found" text.
            If Not String.IsNullOrEmpty(Controlador.Controlador_Produtos.Mensagem_Erro) Then
                Dialogo.Exibir(Tela_Raiz_Manutencao_FCI, Tela_Em_Si_Manutencao_FCI, "Atenção", Controlador.Controlador_Produtos.Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Produto, Nothing, "", TextAlignment.Center, False, True, False)
                Produto.Focus()
            Else
                Dialogo.Exibir(Tela_Raiz_Manutencao_FCI, Tela_Em_Si_Manutencao_FCI, "Atenção", "Produto não localizado!", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Produto, Nothing, "", TextAlignment.Center, False, True, False)
                Produto.Focus()
            End If
        End If

    End Sub

    Private Async Sub Gravar()

        ' The save runs first, and the FCI controller's error message is read afterwards to pick
        ' the error dialog or the success dialog.
        Controlador.Salvar_FCI()

        _Espera_Circular_Manutencao = New Espera_Circular
        _Espera_Circular_Manutencao.Iniciar_Contagem()

        If Not String.IsNullOrEmpty(Controlador.Controlador_FCI.Mensagem_Erro) Then
            Dialogo.Exibir(Tela_Raiz_Manutencao_FCI, Tela_Em_Si_Manutencao_FCI, "Atenção", Controlador.Controlador_FCI.Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Produto, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Dialogo.Exibir(Tela_Raiz_Manutencao_FCI, Tela_Em_Si_Manutencao_FCI, "Atenção", "Produto atualizado com sucesso!", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Produto, Nothing, "", TextAlignment.Center, False, True, False)

        End If


    End Sub

#Region "Eventos (Delegates)"
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        ' Shrinks the screen back to its own minimum size over 100 ms once the search panel
        ' closes. The final size is also set explicitly in the completion callbacks.
        Animar_Altura(Me, CInt(Me.ActualHeight), CInt(Tela_Raiz_Manutencao_FCI.MinHeight), Nothing, 100, 0, Sub() Me.Height = Tela_Raiz_Manutencao_FCI.MinHeight, True)
        Animar_Largura(Me, CInt(Me.ActualWidth), CInt(Tela_Raiz_Manutencao_FCI.MinWidth), Nothing, 100, 0, Sub() Me.Width = Tela_Raiz_Manutencao_FCI.MinWidth, True)

        ' A cancelled search, or one that returns no selection, leaves the current product
        ' untouched. Otherwise the lookup uses the selected row's Ordem.
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Return
            Me.Controlador.Controlador_Produtos.Acha1(Entidade_Selecionada.Linha_Banco_Dados.Ordem, True)
        End If
    End Sub

    Private Sub Produto_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Produto.LostFocus
        ' An empty field or "0" starts a new blank product line instead of running a lookup.
        If String.IsNullOrEmpty(Produto.Text) OrElse Produto.Text = "0" Then

            Controlador.Controlador_Produtos.Nova_Linha(True)

            Return

        End If

        Controlador.Controlador_Produtos.Acha1(Produto.Text, False)
    End Sub

    Private Sub B_Pesquisar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Pesquisar.Click
        Pesquisar()
    End Sub

    Private Sub B_Remover_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Remover.Click
        Dim Mensagem_Alerta As String = "Selecione ao menos uma FCI para remover"

        ' At least one grid row must be selected before the confirmation dialog is shown.
        If DataGrid_Manutencao_FCI.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz_Manutencao_FCI, Tela_Em_Si_Manutencao_FCI, "Remover", Mensagem_Alerta, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Remover, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim msgAviso As String = "Deseja realmente remover a(s) FCI(s) selecionada(s)?"

        ' Yes/No confirmation dialog with "Não" as its default answer; focus returns to the remove
        ' button.
        Dim dialogoRemoverFCI = New Dialogo(Me.Tela_Raiz_Manutencao_FCI, Me.Tela_Em_Si_Manutencao_FCI,
                                            "Remover", msgAviso, {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                            False, "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Remover, False, "", True, False)

        ' Runs when the dialog closes. Any answer other than "Não" goes ahead with the removal.
        AddHandler dialogoRemoverFCI.Dialogo_Concluido, Sub(Dialogo, Args)
                                                            If Dialogo.Botao_Selecionado = "Não" Then Return

                                                            ' Copies the selected rows into a new list before
                                                            ' removing them, so the later removal and the log
                                                            ' text use a fixed set even when the grid selection
                                                            ' changes.
                                                            Dim FCI_Remover As New List(Of Prod_Serv_FCI)(DataGrid_Manutencao_FCI.SelectedItems.Cast(Of Prod_Serv_FCI))

                                                            Me.Controlador.Remover_FCI(FCI_Remover)
                                                            ' When no FCI is left, focus goes to the save button
                                                            ' after the dialog closes.
                                                            If Me.Controlador.Lista.Count = 0 Then
                                                                Dialogo.Retorno_Foco = B_Gravar
                                                            End If

                                                            'No log aparecerá a linha do produto + todos os códigos de FCI, separados por vírgula.
                                                            Dim FCIs As String = String.Join(",", FCI_Remover.Select(Function(I) I.FCI).ToList)

                                                            ' A single log entry records all removed FCI codes,
                                                            ' for example "Apagou FCI(s): A1,B2".
                                                            Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Produtos, S9_Classe_Dados.Util.Log.Enum.Telas.Prod_Serv_Manutencao_FCI, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Apagar, "Apagou FCI(s): " & FCIs)

                                                        End Sub

    End Sub

    Private Sub B_Exportar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Exportar.Click

        Dim Arquivo As String = ""

        Dim Salvar As New System.Windows.Forms.SaveFileDialog

        Salvar.InitialDirectory = Ambiente.Sistema.StartUpPath
        Salvar.FileName = Ambiente.Sistema.StartUpPath & "\Manutenção de FCI.xls"
        Salvar.Filter = "XLS (*.xls) | *.xls"

        Dim SalvarDialog As System.Windows.Forms.DialogResult = Salvar.ShowDialog()

        ' Exports only when the dialog was not cancelled and a file name is present. The default
        ' name sits in the program's start-up folder.
        If SalvarDialog <> System.Windows.Forms.DialogResult.Cancel AndAlso Not String.IsNullOrEmpty(Salvar.FileName) Then
            Arquivo = Salvar.FileName
            Try
                ' Export failures are not rethrown; their message is shown in a dialog.
                Me.DataGrid_Manutencao_FCI.Exportar(JaltaRioControls.JaltaRioDataGrid.Formato_Exportacao.XLS, Arquivo)
            Catch ex As Exception
                Dialogo.Exibir(Tela_Raiz_Manutencao_FCI, Tela_Em_Si_Manutencao_FCI, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Exportar, Nothing, "", TextAlignment.Center, False, True, False)
            End Try
        End If
    End Sub

    Private Sub Produto_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Produto.Clicou_Lupa
        ' Each magnifier click builds a new search panel limited to products: service type off,
        ' Tipo_Prod_Serv "P", all other product types on.
        _Pesquisa_Prod_Serv = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.PRODUTO, True, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", "", True, New UC_Texto_Adicional_Busca_Avancada_2, False)
        _Pesquisa_Prod_Serv.Label_Titulo.Text = "Produtos - Consulta 2"
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada
            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = False
            .Tipo_Prod_Serv = "P"
        End With
        ' These minimum sizes are the targets the screen grows to before the panel is shown.
        _Pesquisa_Prod_Serv.MinHeight = 432
        _Pesquisa_Prod_Serv.MinWidth = 868

        ' Captured once so both animation callbacks resize the same container.
        Dim Janela As Window = Janela_Responsavel

        ' The height and width animations run for 100 ms. When the container is a host window,
        ' each callback also resizes that window.
        Animar_Altura(Me, CInt(Me.ActualHeight), CInt(_Pesquisa_Prod_Serv.MinHeight), Nothing, 100, 0,
                      Sub()
                          Me.Height = _Pesquisa_Prod_Serv.MinHeight

                          'Permite que o container da tela, seja ele janela ou a tela host, seja redimensionada junto.
                          If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Prod_Serv.MinWidth
                          End If
                      End Sub, False)

        Animar_Largura(Me, CInt(Me.ActualWidth), CInt(_Pesquisa_Prod_Serv.MinWidth), Nothing, 100, 0,
                       Sub()
                           ' The panel starts invisible. It is then attached over the screen with
                           ' the current Produto text and revealed by Exibir, once the width
                           ' animation has finished.
                           _Pesquisa_Prod_Serv.Opacity = 0
                           _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz_Manutencao_FCI, Tela_Em_Si_Manutencao_FCI, B_Pesquisar, Produto.Text, New Thickness(20, 50, 20, 50), Produto, False, True, True, 0)

                           _Pesquisa_Prod_Serv.Exibir(100, 0, Nothing, True)

                           Me.Width = _Pesquisa_Prod_Serv.MinWidth

                           'Permite que o container da tela, seja ele janela ou a tela host, seja redimensionada junto.
                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Prod_Serv.MinHeight
                           End If
                       End Sub, False)


    End Sub

    ''' <summary>
    ''' Shared by the button and the F2 shortcut, which calls it with no arguments.
    ''' </summary>
    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        Gravar()
    End Sub

    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        ' Clears through the controller and returns focus to the product field, ready for a new
        ' code.
        Me.Controlador.Limpar_Campos()
        Produto.Focus()
    End Sub

#End Region


End Class
