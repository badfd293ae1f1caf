' Code-behind for a WPF screen where a product's price is entered in a price table, with a
' Classe_Lanca_Precos controller as its DataContext. Picking a table or leaving the product field
' calls Acha1 to load a matching row. The dirty checker is paused around that load and restarted,
' so loaded values do not count as user edits. Saving checks permission, takes a snapshot of old
' values when an existing row is edited, saves through the controller and writes three kinds of
' log. The product lookup resizes the host to fit a search panel, and when the search ends it
' shrinks the host back and passes the chosen item to the controller.
Imports System.Data.Entity
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Excecao
Imports JaltaRioControls

Public Class Tela_Lanca_Preco

    ''' <summary>
    ''' Built again on every magnifier click; WithEvents keeps Terminou_Pesquisa attached to
    ''' whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Lanca_Precos


    ''' <summary>
    ''' Its DirtyChanged event turns B_Gravar on and off. Start is called after loading, saving,
    ''' finding a row and creating a row, and Pausado is switched on around controller loads.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    ''' <summary>
    ''' Holds the row being edited and its context, and becomes the DataContext in Loaded.
    ''' </summary>
    Private _Controlador As New Classe_Lanca_Precos

    Public ReadOnly Property Controlador As Classe_Lanca_Precos
        Get
            Return _Controlador
        End Get
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Container is set here, before Loaded calls Start, so the checker knows which controls to
        ' watch.
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Me

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub Tela_Lanca_Preco_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and released again for any other key, so only F1 is consumed.
        e.Handled = True

        Select Case e.Key

            Case Key.F1

                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Else

                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Loaded can fire more than once in WPF, for example when the element is moved to another
    ''' host; the flag keeps the setup below from running twice.
    ''' </summary>
    Private _Carregado As Boolean = False
    Private Sub Tela_Lanca_Preco_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If _Carregado Then Exit Sub
        _Carregado = True

        _DChecker.Start()

        ' The table list is filled before the DataContext is set, so the bindings find it ready.
        _Controlador.Remonta_Lista_Tabela_Preco()

        Me.DataContext = _Controlador

        Tabela.Focus()

    End Sub

#Region "Toolbar"

    Private Sub B_Novo_Click() Handles B_Novo.Click

        Novo(True)

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' Saving is offered only while there are unsaved changes.
        B_Gravar.IsEnabled = e.Dirty

    End Sub

    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells the save button that the save failed. Controle starts as B_Novo
    ''' and is changed only when a required-field error names a known field.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        'Realiza qualquer validação necessária aqui embaixo

        Dim Controle As Control = B_Novo

        Try

            ' Must be read before Gravar_Linha, because after the save the row's Ordem is what
            ' goes into the logs.
            Dim Novo As Boolean = (_Controlador.Linha.Ordem = 0)

            ' Without save permission for "Lancamento_Precos" the handler stops here, and nothing
            ' is written or logged.
            If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Lancamento_Precos", Classe_Segurancas.Tipo_Funcao.Gravar, B_Gravar, "", True) Then

                e.Ocorreu_Erro = True

                Exit Sub

            End If

            ' A detailed log is kept only for rows that already exist (Ordem > 0) and only when
            ' the current branch asks for it; a new row has no earlier values to compare.
            Dim Gravou_LOG_Registro_Detalhado As Boolean = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And _Controlador.Linha.Ordem > 0

            Dim Log_Detalhado_Novo_Valor As New Funcoes_Util_Dados.Log_Detalhado

            If Gravou_LOG_Registro_Detalhado Then

                'Antes de gravar, registra os valores anteriores as modificações que o usuário efetuou
                Log_Detalhado_Novo_Valor.Registrar_Valores_Antigos(_Controlador.Linha, _Controlador.Contexto_Linha.ChangeTracker)

            End If

            ' Any required-field error thrown here skips the checker restart and all logging
            ' below.
            _Controlador.Gravar_Linha()

            ' Restarted after saving so that later edits are tracked from the saved state.
            _DChecker.Start()

            If Novo Then
                ' For a product whose Valor_Detalhe is "X" saved as Ordem 15, the text is "X -
                ' Ordem 15".
                Grava_Log(_Controlador.Detalhe_Produto.Valor_Detalhe & " - Ordem " & _Controlador.Linha.Ordem, Funcoes_Util_Dados.Tipo_Log.Novo)
            Else
                Grava_Log(_Controlador.Detalhe_Produto.Valor_Detalhe & " - Ordem " & _Controlador.Linha.Ordem, Funcoes_Util_Dados.Tipo_Log.Alteração)
            End If

            If Gravou_LOG_Registro_Detalhado Then

                'Grava Log Detalhado

                Dim Valores As New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                ' Only these three row properties are compared. Nome_Campo_Comparar is the
                ' property name and Nome_Campo_Apresentar is the label written to the log.
                Valores.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Ordem_Tabela_Preco", .Nome_Campo_Apresentar = "Ordem da Tabela de Preço"})
                Valores.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Preco", .Nome_Campo_Apresentar = "Preço"})
                Valores.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log() With {.Nome_Campo_Comparar = "Inativo", .Nome_Campo_Apresentar = "Inativo"})

                Log_Detalhado_Novo_Valor.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Logistica, Me.Tela_Enum, Valores, " Registro " & _Controlador.Detalhe_Produto.Valor_Detalhe)

            End If

            ' A second, separate log; both branches record the Gravar action and differ only in
            ' wording.
            Dim Descricao_Log As String

            If Novo Then

                Descricao_Log = "Gravou preço do produto " & _Controlador.Detalhe_Produto.Valor_Detalhe & " na tabela " & _Controlador.Linha.Ordem_Tabela_Preco
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Logistica, S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Lanca_Precos, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Gravar, Descricao_Log)

            Else

                Descricao_Log = "Alterou preço do produto " & _Controlador.Detalhe_Produto.Valor_Detalhe & " na tabela " & _Controlador.Linha.Ordem_Tabela_Preco
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Logistica, S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Lanca_Precos, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Gravar, Descricao_Log)

            End If

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' The field name on the exception selects the control that gets the error message and
            ' is handed to the dialog; an unknown name leaves B_Novo.
            e.Ocorreu_Erro = True

            Select Case ex.Nome_Campo

                Case "Tabela"

                    Controle = Tabela
                    Tabela.Mensagem_Erro = ex.Message

                Case "Produto"

                    Controle = Produto
                    Produto.Mensagem_Erro = ex.Message

                Case "Preço"

                    Controle = Preco
                    Preco.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            ' Any other failure is shown with the exception's own message, and Controle is still
            ' B_Novo.
            e.Ocorreu_Erro = True

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region

#Region "Produto"

    Private Sub Produto_Clicou_Lupa() Handles Produto.Clicou_Lupa

        ' A new search is built on every click with three search levels, and the filter below
        ' limits which items it lists.
        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", New String() {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "", "", "Nome", New Tela_ProdServ_Busca_Filtro(), Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional(), "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal, New Classe_ProdServ(False, True), Nothing, Nothing, "", Nothing)

        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro

            ' Every product type except services is allowed, three records per page.
            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = False
            .Registros_Pagina = 3

        End With

        ' Read now because the completion lambdas run only after the animations end.
        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Host As FrameworkElement = Me

        ' Height and width animate at the same time towards the search panel's minimum size. When
        ' each ends, the size is fixed on the host, and for a JaltaRioJanela_Host owner the window
        ' is resized too.
        Animar_Altura(Host, CInt(Host.ActualHeight), CInt(_Pesquisa_Prod_Serv.Altura_Minima), Nothing, 100, 0,
                      Sub()

                          '_Pesquisa_Prod_Serv.Opacity, mesmo fixado na zero ainda responde ao teclado o que é ruim, assim esta solução me parece mais
                          'adequada evitando que o usuário tecle dentro do componente mesmo achando que o mesmo está invisivel

                          Host.Height = _Pesquisa_Prod_Serv.Altura_Minima

                          If TypeOf (OwnerWindow) Is JaltaRioJanela_Host Then

                              OwnerWindow.Width = _Pesquisa_Prod_Serv.Largura_Minima

                          End If

                      End Sub, False)

        Animar_Largura(Host, CInt(Host.ActualWidth), CInt(_Pesquisa_Prod_Serv.Largura_Minima), Nothing, 100, 0,
                       Sub()

                           ' The search opens only after the width animation has finished,
                           ' starting at opacity 0, and Exibir is called right after
                           ' Abrir_Selecao.
                           _Pesquisa_Prod_Serv.Opacity = 0

                           _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Produto, Produto.Text, New Thickness(10, 10, 10, 10), Produto, False, True, True, True, True)

                           _Pesquisa_Prod_Serv.Exibir(100, 0, Nothing, True)

                           '_Pesquisa_Prod_Serv.Opacity, mesmo fixado na zero ainda responde ao teclado o que é ruim, assim esta solução me parece mais
                           'adequada evitando que o usuário tecle dentro do componente mesmo achando que o mesmo está invisivel

                           Host.Width = _Pesquisa_Prod_Serv.Largura_Minima

                           If TypeOf (OwnerWindow) Is JaltaRioJanela_Host Then

                               OwnerWindow.Height = _Pesquisa_Prod_Serv.Altura_Minima

                           End If

                       End Sub, False)

    End Sub

    Private Sub Tabela_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Tabela.SelectionChanged

        ' If Acha1 loads an existing row, Start makes it the clean baseline; otherwise the checker
        ' is only resumed, so edits already made stay pending.
        _DChecker.Pausado = True

        If _Controlador.Acha1() Then

            _DChecker.Start()

        Else

            _DChecker.Pausado = False

        End If

    End Sub

    Private Sub Produto_LostFocus(sender As Object, e As RoutedEventArgs) Handles Produto.LostFocus


        ' Pushes the typed code into the controller now, so Acha1 reads the current text rather
        ' than the old value.
        Produto.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        _DChecker.Pausado = True

        If _Controlador.Acha1() Then

            _DChecker.Start()

        Else

            _DChecker.Pausado = False

        End If

    End Sub

#End Region


    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        'Realiza qualquer validação necessária aqui embaixo

        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

    End Sub

    Private Sub Botoes_Controle_Tela_Depois_Acoplar() Handles Botoes_Controle_Tela.Depois_Acoplar

        ' When docked the screen is centered in its host; Depois_Desacoplar sets it back to
        ' stretch.
        Me.VerticalAlignment = Windows.VerticalAlignment.Center
        Me.HorizontalAlignment = Windows.HorizontalAlignment.Center
        Tela_Raiz.VerticalAlignment = Windows.VerticalAlignment.Center
        Tela_Raiz.HorizontalAlignment = Windows.HorizontalAlignment.Center

    End Sub

    Private Sub Botoes_Controle_Tela_Depois_Desacoplar() Handles Botoes_Controle_Tela.Depois_Desacoplar

        Me.VerticalAlignment = Windows.VerticalAlignment.Stretch
        Me.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        Tela_Raiz.VerticalAlignment = Windows.VerticalAlignment.Stretch
        Tela_Raiz.HorizontalAlignment = Windows.HorizontalAlignment.Stretch

    End Sub

#Region "Atalhos"

    Private Sub Tela_Lanca_Preco_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown

        ' Keys that come from inside a dialog or a search panel are ignored, so the shortcuts do
        ' not fire while those are in use.
        If Not TypeOf (e.OriginalSource) Is UIElement OrElse Localiza_Visual_Parent(Of Dialogo)(CType(e.OriginalSource, UIElement), Nothing) IsNot Nothing OrElse Localiza_Visual_Parent(Of Tela_Busca_Simples)(CType(e.OriginalSource, UIElement), Nothing) IsNot Nothing Then

            Exit Sub

        End If

        ' Acts only when the key came from inside a Tela_Lanca_Preco.
        Dim Tela As Tela_Lanca_Preco = Localiza_Visual_Parent(Of Tela_Lanca_Preco)(CType(e.OriginalSource, UIElement), Nothing)

        If Tela IsNot Nothing Then

            Select Case e.Key

                Case Key.F2

                    If B_Gravar.IsEnabled Then

                        ' Moving focus to the button first makes the field being edited lose
                        ' focus, so its LostFocus binding update and Produto_LostFocus run before
                        ' Gravar.
                        B_Gravar.Focus()

                        B_Gravar.Gravar(False)

                    End If

                Case Key.F5

                    ' Goes through Novo(True), so the user is asked before unsaved changes are
                    ' thrown away.
                    B_Novo_Click()

                Case Key.Escape

                    ' Uses the normal close path, so Antes_Fechar still asks about unsaved
                    ' changes.
                    Botoes_Controle_Tela.Fechar()

            End Select

        End If

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' A double click on the control buttons is passed on only while docked; otherwise it is
        ' swallowed.
        If Acoplado Then

            e.Handled = False

        Else

            e.Handled = True

        End If

    End Sub

#End Region

    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        ' Works out to 100, the same duration used when the search opened.
        Dim velocidade = (100 * New Decimal(1))

        Dim Janela_Pesquisa As Window = Janela_Responsavel

        Dim Host As FrameworkElement = Me

        ' The host shrinks back to Tela_Raiz's minimum size whether the search was cancelled or
        ' not.
        Animar_Altura(Host, CInt(Host.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(velocidade), 0,
                      Sub()
                          Host.Height = Tela_Raiz.MinHeight
                      End Sub, True)

        Animar_Largura(Host, CInt(Host.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(velocidade), 0,
                       Sub()
                           Host.Width = Tela_Raiz.MinWidth
                       End Sub, True)

        ' A cancelled search or an empty selection leaves the controller's data unchanged.
        If Not Cancelado Then

            If Entidade_Selecionada Is Nothing Then Exit Sub

            _Controlador.Preenche_Dados_Prod_Serv_Selecionado(Entidade_Selecionada)

        End If

    End Sub

    ''' <summary>
    ''' Returns False only when the user refuses to discard changes. If the table is pinned, its
    ''' number is read before the row is replaced and written back afterwards, so a pinned table 3
    ''' carries over to the new row.
    ''' </summary>
    Private Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Integer = 0, Optional ByVal Ignorar_Foco As Boolean = False) As Boolean

        Dim TabelaPinada As Integer

        If Pinavel_Tabela.Pinado Then

            TabelaPinada = _Controlador.Linha.Ordem_Tabela_Preco

        End If

        If Verificar_DChecker Then

            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return False

        End If

        Limpa_Mensagens_Erro(Me)

        B_Gravar.Ocultar_Gravado()

        Tabela.SelectedIndex = -1
        Produto.Text = ""
        Produto_Nome.Text = ""

        ' A new row is created only when Novo_Codigo is 0; with any other code the current row
        ' stays and Start is not called.
        If Novo_Codigo = 0 Then

            _Controlador.Ordem_Prod_Serv = 0
            _Controlador.Ordem_Tabela_Preco = 0
            _Controlador.Nova_Linha()

            _DChecker.Pausado = True


        End If

        Tabela.Focus()

        _DChecker.Pausado = False

        If Novo_Codigo = 0 Then

            _DChecker.Start()

        End If

        If Pinavel_Tabela.Pinado Then

            _Controlador.Linha.Ordem_Tabela_Preco = TabelaPinada

        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes an informative entry tagged with the row's Ordem, its price, its table number and the
    ''' current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)

        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Logistica, Me.Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Informativo, Descricao, _Controlador.Linha.Ordem, _Controlador.Linha.Preco, "Ordem Tabela de Preço: " & _Controlador.Linha.Ordem_Tabela_Preco, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

End Class
