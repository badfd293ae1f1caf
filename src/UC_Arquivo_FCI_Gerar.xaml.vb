' A WPF user control that builds a list of products for an FCI file and hands every data operation
' to a Classe_Arquivo_FCI_Gerar controller, which is also its DataContext. The view gathers input:
' a product code typed or picked through the advanced search, a price table and a destination
' folder. It forwards that input to the controller and turns the controller's validation
' exceptions into modal dialogs, marking the field at fault. All dialogs and search windows open
' inside the containers of Tela_Pai, so that property must be set before the user can act. The
' product list loads on the first Loaded event and again on refresh. File generation first asks
' for confirmation when any listed product has a zero price or FCI value.
Imports System.ComponentModel
Imports System.Windows.Markup
Imports System.Data
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports System.Drawing.Printing
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Windows.Controls.Primitives
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports System.Data.Entity
Imports System.Globalization.CultureInfo

Public Class UC_Arquivo_FCI_Gerar

#Region "Objetos de Memória e Enumeradores"

    ''' <summary>
    ''' Fixed screen identifier handed to the help opener when F1 is pressed.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.FCI_Gerar_Arquivo_Portaria
        End Get
    End Property

    ''' <summary>
    ''' Created with the control and bound as DataContext once in the constructor, so assigning a
    ''' different controller later would leave the bindings on the old instance.
    ''' </summary>
    Public Property Controlador As Classe_Arquivo_FCI_Gerar = New Classe_Arquivo_FCI_Gerar

    ''' <summary>
    ''' Declared WithEvents so the Dialogo_Concluido handler below receives the answer; each new
    ''' warning replaces the previous instance.
    ''' </summary>
    Dim WithEvents _Dialogo_Gerar_Arquivo As Dialogo

    ''' <summary>
    ''' Reassigned on every magnifier click, and WithEvents moves the Terminou_Pesquisa handler to
    ''' the new window each time.
    ''' </summary>
    Dim WithEvents _Pesquisa_Prod_Serv As Tela_Busca_ProdServ_Avancada

    Dim _Espera_Circular_Gerar_Arquivo As Espera_Circular

#End Region

    ''' <summary>
    ''' Supplies the root and screen containers for every dialog, search and registration window;
    ''' the handlers dereference it without a check.
    ''' </summary>
    Public Property Tela_Pai As FciFileScreen

    Public Sub New()

        InitializeComponent()

        Me.DataContext = Controlador

    End Sub

#Region "Métodos"

    Private Sub Pesquisar_Produtos()

        Controlador.Pesquisar_Produtos()

    End Sub

    Private Sub Atualizar_Preco_Venda()

        Controlador.Atualiza_Preco_Venda()

    End Sub

    Public Sub Gravar_Produtos()

        Controlador.Gravar_Produtos()

    End Sub

    Private Sub Gerar_Arquivo_FCI()

        ' A refusal is shown as the add button's are; a blank destination folder marks its box.
        Try
            Controlador.Gerar_Arquivo_FCI()
        Catch ex As Exception
            Dim Controle_Erro As Control = B_Gerar_Arquivo
            If TypeOf ex Is Campo_Obrigatorio_Branco Then
                Controle_Erro = Gravar_Destino
                Gravar_Destino.Mensagem_Erro = ex.Message
            End If
            Dialogo.Exibir(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, Controle_Erro, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' A cancelled search, or one with no row chosen, leaves the current product as it was.
    ''' Otherwise the chosen row's Ordem is looked up with True as the second argument, while the
    ''' LostFocus path passes False.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            Controlador.Controlador_Produtos.Acha1(Entidade_Selecionada.Linha_Banco_Dados.Ordem, True)
        End If

    End Sub

    Private Sub Produto_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Produto.Clicou_Lupa

        ' A fresh search window is built on each click; the filter below enables every product
        ' kind, turns services off and fixes the type to "P".
        _Pesquisa_Prod_Serv = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Normal_e_Serv, True, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", "", True, New UC_Texto_Adicional_Busca_Avancada_2, False)

        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro_Busca_Avancada
            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = False
            .Tipo_Prod_Serv = "P"
        End With

        ' The box's current text is passed as the starting search, and the product box is passed
        ' as the target control.
        _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, B_Adicionar_Item, Produto.Text, Nothing, Produto, False, True, True, 0)

    End Sub

    Private Sub Produto_LostFocus(sender As Object, e As RoutedEventArgs) Handles Produto.LostFocus

        ' An empty box and a "0" both reset to a new blank line instead of running a lookup; for
        ' example, typing 0 and tabbing away clears the product.
        If String.IsNullOrEmpty(Produto.Text) Then
            Controlador.Controlador_Produtos.Nova_Linha(False)
            Exit Sub
        ElseIf Produto.Text = "0" Then
            Controlador.Controlador_Produtos.Nova_Linha(False)
            Exit Sub
        End If

        ' Any other text is passed as the key to Acha1.
        Controlador.Controlador_Produtos.Acha1(Produto.Text, False)

    End Sub

    Private Sub UC_Arquivo_FCI_Gerar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The event is marked handled first so that only F1 is consumed; every other key is set
        ' back to unhandled and keeps routing.
        e.Handled = True

        Select Case e.Key

            Case Key.F1

                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub UC_Arquivo_FCI_Gerar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again when the control is re-added to the visual tree, and this
        ' per-instance Static flag keeps the product search to the first load only.
        Static _carregamentoIniciado As Boolean = False

        If _carregamentoIniciado Then Exit Sub

        _carregamentoIniciado = True

        Call Pesquisar_Produtos()

    End Sub

    Private Sub B_Adicionar_Item_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Item.Click

        Dim Mensagem_Alerta As String = ""

        ' This is the default when an exception names no known field: the alert then refers to the
        ' add button.
        Dim Controle_Erro As Control = B_Adicionar_Item

        ' Each catch stores the message and, when it recognises the field name, flags the product
        ' box, then jumps to the shared alert. The specific exception types must stay ahead of the
        ' general Exception catch.
        Try
            Controlador.Adicionar_Produto()

            ' After a successful add, focus goes back to the product box for the next entry.
            Produto.Focus()

        Catch ex As Campo_Incorreto

            Mensagem_Alerta = ex.Message

            Select Case ex.Nome_Campo
                Case "Origem", "FCI"
                    Controle_Erro = Produto
                    Produto.Mensagem_Erro = ex.Message
            End Select

            GoTo Alerta
        Catch ex As Campo_Obrigatorio_Branco
            Mensagem_Alerta = ex.Message

            Select Case ex.Nome_Campo
                Case "Produto"
                    Controle_Erro = Produto
                    Produto.Mensagem_Erro = ex.Message
            End Select

            GoTo Alerta
        Catch ex As Valor_Ja_Esta_na_Lista

            Mensagem_Alerta = ex.Message

            Select Case ex.Nome_Campo
                Case "Produto"
                    Controle_Erro = Produto
                    Produto.Mensagem_Erro = ex.Message
            End Select

            GoTo Alerta
        Catch ex As Exception

            Mensagem_Alerta = ex.Message
            GoTo Alerta

        End Try

        ' Only the success path reaches this line, which skips the alert.
        Exit Sub

Alerta:

        Dialogo.Exibir(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Atenção", Mensagem_Alerta, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, Controle_Erro, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    Private Sub B_Remover_Linha_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Linha.Click

        ' With nothing selected, the user gets an informational dialog and no removal
        ' confirmation.
        If DataGrid_Itens.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Remover", "Selecione ao menos um produto para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, B_Remover_Linha, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Msg As Dialogo = New Dialogo(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Remover", "Deseja realmente remover o(s) produto(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Médio, Nothing, B_Remover_Linha, False, "", True, False)

        AddHandler Msg.Dialogo_Concluido, Sub(Dialogo, Args)

                                              If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

                                              ' The selection is copied into its own list, so
                                              ' removing rows from the grid cannot alter the
                                              ' collection handed to the controller.
                                              Dim itens_selecionados As List(Of View_Prod_Serv_Gerar_FCI_Externo) = New List(Of View_Prod_Serv_Gerar_FCI_Externo)(DataGrid_Itens.SelectedItems.Cast(Of View_Prod_Serv_Gerar_FCI_Externo))

                                              Controlador.Remover_Produtos(itens_selecionados)

                                              ' When the removal leaves nothing selected, the
                                              ' dialog's return focus is moved to the product box.
                                              If DataGrid_Itens.SelectedItems.Count = 0 Then

                                                  Dialogo.Retorno_Foco = Produto

                                              End If

                                          End Sub

    End Sub

    Private Sub B_Remover_Todos_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Todos.Click

        Dim Msg As Dialogo = New Dialogo(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Remover", "Deseja realmente remover todos os produtos?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Médio, Nothing, B_Remover_Linha, False, "", True, False)

        AddHandler Msg.Dialogo_Concluido, Sub(Dialogo, Args)

                                              If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

                                              ' This removes whatever Lista_Filtrada holds, the
                                              ' same list that the generate check scans.
                                              Controlador.Remover_Produtos(Controlador.Controlador_Gerar_FCI.Lista_Filtrada)

                                              If DataGrid_Itens.SelectedItems.Count = 0 Then

                                                  Dialogo.Retorno_Foco = Produto

                                              End If

                                          End Sub

    End Sub
    Private Sub Tabelas_Preco_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Tabelas_Preco.SelectionChanged

        ' The selected value is pushed to the source before the price refresh, so
        ' Atualiza_Preco_Venda reads the new table instead of waiting for the binding's own
        ' update.
        Tabelas_Preco.GetBindingExpression(JaltaRioComboBox.SelectedValueProperty).UpdateSource()

        Call Atualizar_Preco_Venda()

    End Sub

    Private Sub B_Localizar_Pasta_Click(sender As Object, e As RoutedEventArgs) Handles B_Localizar_Pasta.Click

        Dim Localizar_Pasta As New System.Windows.Forms.FolderBrowserDialog

        With Localizar_Pasta

            .RootFolder = Environment.SpecialFolder.Desktop
            .ShowNewFolderButton = True
            .SelectedPath = "C:\\"
            .Description = "Selecione a pasta destino do arquivo de FCI"

        End With

        ' A cancel or an empty path keeps the existing destination; an accepted folder also clears
        ' any earlier error mark on the box.
        If Localizar_Pasta.ShowDialog <> System.Windows.Forms.DialogResult.Cancel AndAlso Localizar_Pasta.SelectedPath <> "" Then

            Controlador.Destino_Arquivo = Localizar_Pasta.SelectedPath
            Gravar_Destino.Mensagem_Erro = String.Empty

        End If

    End Sub

    Private Sub B_Cadastrar_Item_Click(sender As Object, e As RoutedEventArgs) Handles B_Cadastrar_Item.Click

        Dim Tela_Prod_Serv = New Tela_ProdServ

        AddHandler Tela_Prod_Serv.Gravou_Prod, Sub(Prod_Serv)

                                                   Dim Msg As Dialogo = New Dialogo(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Retornar", "Deseja retornar para a tela anterior?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Médio, Nothing, B_Remover_Linha, False, "", True, False)

                                               End Sub

        ' Opens product registration inside the parent screen's containers and passes the parent's
        ' menu along.
        Tela_Prod_Serv.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, Visibility.Visible, True, Visibility.Collapsed, Nothing, True, Tela_Pai.Menu_Pai)

    End Sub

    Private Sub B_Atualizar_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar_Lista.Click

        Call Pesquisar_Produtos()

    End Sub

    Private Sub B_Gerar_Arquivo_Click(sender As Object, e As RoutedEventArgs) Handles B_Gerar_Arquivo.Click

        ' A single product with a zero Preco_Venda or a zero FCI_Valor is enough to trigger the
        ' prompt; for example, price 10 with FCI 0 asks first. When no zeros are found, generation
        ' runs directly.
        If Controlador.Controlador_Gerar_FCI.Lista_Filtrada.Where(Function(Produto_FCI) Produto_FCI.Preco_Venda = 0 Or Produto_FCI.FCI_Valor = 0).Count > 0 Then

            ' Assigning the WithEvents field routes the answer to the handler below; the default
            ' button is "Não".
            _Dialogo_Gerar_Arquivo = New Dialogo(Tela_Pai.Tela_Raiz_Arquivo_FCI, Tela_Pai.Tela_Em_Si_Arquivo_FCI, "Atenção", "Alguns produtos estão com os valores incorretos." & vbNewLine & "Verifique os campos marcados." & vbNewLine & "Deseja continuar assim mesmo?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Médio, Nothing, B_Gerar_Arquivo, False, "", True, False)

        Else

            Call Gerar_Arquivo_FCI()

        End If

    End Sub

    Private Sub _Dialogo_Gerar_Arquivo_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Gerar_Arquivo.Dialogo_Concluido

        ' Any answer other than "Não" goes on to generation, which still reports its own errors.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Call Gerar_Arquivo_FCI()

    End Sub

    Private Sub B_Gravar_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Gravar.MouseUp

        ' The mouse-up only starts the balloon; the save itself runs from the balloon's
        ' Verifica_Sucesso event.
        Balao_Gravar2.Iniciar()

    End Sub

    Private Sub Balao_Gravar_Verifica_Sucesso(sender As Object, e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Gravar2.Verifica_Sucesso

        ' The balloon's animations are cancelled for this check before Gravar_Produtos runs.
        e.Cancelar_Animacoes = True

        Call Gravar_Produtos()

    End Sub

#End Region

End Class
