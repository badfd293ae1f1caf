' Collects the filters for a credit balance report of customers or suppliers and sends them to a
' Classe_Credito_Cliente_Relatorio controller, which is the screen's DataContext. The magnifier
' buttons open search overlays inside Tela_Raiz. While an overlay is open the screen animates to a
' larger size, and it shrinks back to Tela_Raiz's minimum size when the overlay closes. Each
' selection is copied into Detalhe_Filial or Detalhe_Cliente. Printing first runs the controller's
' query so that validation errors can be shown on the right field. It then logs the action and
' opens the report behind a waiting spinner.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Credito_Cliente_Empresa

    ''' <summary>
    ''' Holds the report kind, the branch and client details and the dates, and runs both the query
    ''' and the report. The XAML bindings read it through DataContext.
    ''' </summary>
    Private Controlador As New S9_Classes.Classe_Credito_Cliente_Relatorio

#Region "Busca Filiais"
    ''' <summary>
    ''' Its Selecionou_Entidade event is handled by _Busca_Basico_Filiais_Selecionou_Entidade below.
    ''' </summary>
    Private WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa

        ' Opens the branch search seeded with the current Text_Filial text. The predicate leaves
        ' out any branch whose Codigo is 0.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si,
                                             "Filiais - Busca", Text_Filial,
                                              Nothing, Text_Filial.Text, Nothing, Function(F) F.Codigo <> 0,
                                              Nothing, "", Nothing, Nothing, New Thickness(10, 50, 10, 10), Nothing, False, False,
                                              Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, False, True, True, "")

        ' Finds the overlay just opened by exact type among Tela_Raiz's children. FirstOrDefault
        ' yields Nothing when there is none, and then no resizing is wired up.
        Dim Busca_Basico_Filiais = CType((From telas As UIElement In Tela_Raiz.Children
                                          Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                          Select telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))

        If Busca_Basico_Filiais Is Nothing = False Then
            Dim Janela As Window = Janela_Responsavel
            Dim Elemento As FrameworkElement = Me

            ' The value named Largura, 420 plus vertical padding, becomes the target height, and
            ' Altura, 480 plus horizontal padding, becomes the target width. With a Padding of 10
            ' on every side these are 440 and 500.
            Dim Busca_Basico_Filiais_Largura As Decimal = 420 + (Busca_Basico_Filiais.Padding.Top + Busca_Basico_Filiais.Padding.Bottom)
            Dim Busca_Basico_Filiais_Altura As Decimal = 480 + (Busca_Basico_Filiais.Padding.Right + Busca_Basico_Filiais.Padding.Left)

            ' When the overlay leaves the tree, the screen animates back to Tela_Raiz's minimum
            ' size. The completion callbacks then fix Height and Width to those values.
            AddHandler Busca_Basico_Filiais.Unloaded, Sub()
                                                          Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub() Elemento.Height = Tela_Raiz.MinHeight, True)
                                                          Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub() Elemento.Width = Tela_Raiz.MinWidth, True)
                                                      End Sub

            ' In both callbacks the host window receives the same width and height as the element,
            ' here 500 by 440 in the padding example. The host is resized only when it is a
            ' JaltaRioJanela_Host.
            AddHandler Busca_Basico_Filiais.Loaded, Sub()
                                                        Animar_Altura(Elemento, Elemento.ActualHeight, Convert.ToInt32(Busca_Basico_Filiais_Largura), Nothing, 100, 0,
                                                                      Sub()
                                                                          Elemento.Height = Convert.ToDouble(Busca_Basico_Filiais_Largura)
                                                                          If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                              Janela.Width = Convert.ToDouble(Busca_Basico_Filiais_Altura)
                                                                          End If
                                                                      End Sub, False)
                                                        Animar_Largura(Elemento, Elemento.ActualWidth, Convert.ToInt32(Busca_Basico_Filiais_Altura), Nothing, 100, 0,
                                                                       Sub()
                                                                           Elemento.Width = Convert.ToDouble(Busca_Basico_Filiais_Altura)
                                                                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                               Janela.Height = Convert.ToDouble(Busca_Basico_Filiais_Largura)
                                                                           End If
                                                                       End Sub, False)
                                                    End Sub

        End If


    End Sub

    ''' <summary>
    ''' Only the first selected branch is used. A Nothing list is ignored, but an empty list would
    ''' make First throw.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Selecionou_Entidade(Entidades_Selecionada As System.Collections.Generic.List(Of Filiais)) Handles _Busca_Basico_Filiais.Selecionou_Entidade

        If Entidades_Selecionada Is Nothing = False Then
            ' The three writes are done while Desabilita_Buscas is True, and the flag is set back
            ' to False right after them.
            Controlador.Detalhe_Filial.Desabilita_Buscas = True

            ' Ordem becomes the saved value, Codigo the key and Nome the text shown in the field.
            Controlador.Detalhe_Filial.Valor_Salvar = Entidades_Selecionada.First.Ordem
            Controlador.Detalhe_Filial.Valor_Chave = Entidades_Selecionada.First.Codigo
            Controlador.Detalhe_Filial.Valor_Detalhe = Entidades_Selecionada.First.Nome

            Controlador.Detalhe_Filial.Desabilita_Buscas = False
        End If

    End Sub

#End Region

#Region "Busca Clientes"
    Private WithEvents _Busca_Basico_Cli_For As Tela_Busca_Basicos(Of Cli_For, Cli_For)

    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        Dim Fornecedor As Boolean = True
        ' Customers are searched only for Relatorio_Credito_Cliente_Faturado. Every other
        ' Tela_De_Origem searches suppliers.
        If Controlador.Tela_Relatorio = Tela_De_Origem.Relatorio_Credito_Cliente_Faturado Then Fornecedor = False

        Prepara_Fornecedor_Cliente(Fornecedor)
    End Sub

    ''' <summary>
    ''' The shrink animation runs before the cancel check, so a cancelled search still puts the
    ''' screen back to its minimum size.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub() Elemento.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub() Elemento.Width = Tela_Raiz.MinWidth, True)


        If Cancelado = True Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' Same write pattern as for the branch, here storing the chosen Cli_For_Movimento's Ordem,
        ' Codigo and Nome.
        Controlador.Detalhe_Cliente.Desabilita_Buscas = True

        Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome

        Controlador.Detalhe_Cliente.Desabilita_Buscas = False

    End Sub

    ''' <summary>
    ''' A new search screen is built on every click. Assigning it to the WithEvents field moves the
    ''' Terminou_Pesquisa handler onto the new instance.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente(Optional ByVal Fornecedor As Boolean = True)

        ' The title follows the Fornecedor flag. The three template names are the layouts the user
        ' can switch between.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For_Movimento, S9_Classes.Classe_Cli_For, S9_Telas.Tela_Cli_For)(IIf(Fornecedor, "Fornecedores - Busca", "Clientes - Busca"), New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView,
                                                                        Nothing, Nothing, False, False,
                                                                        Nothing,
                                                                        "", "Últimos Acessados",
                                                                        Nothing, True,
                                                                        Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Faturamento, New S9_Classes.Classe_Cli_For(False, False),
                                                                        Nothing, Nothing, "", Nothing)


        ' Photos are searched only in the Busca_Completa_CliFor layout. This handler keeps the
        ' flag in step with template changes, and the next line sets it for the initial layout.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)

                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

                                                       End Sub

        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"


        With _Pesquisa_Cliente.Controlador.Controlador_Filtro

            ' Clearing the filter first means only the values set below apply. Exactly one of
            ' Tipo_Cliente and Tipo_Fornecedor ends up True, only active records are listed, and
            ' pages hold 3 records.
            .Limpar_Propriedades()

            .Tipo_Cliente = Not Fornecedor
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = Fornecedor
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True

            .Registros_Pagina = 3

        End With

        ' These minimum sizes, 532 by 908, are also the targets of the grow animations below.
        _Pesquisa_Cliente.MinHeight = 532
        _Pesquisa_Cliente.MinWidth = 908

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Animar_Altura(Elemento, Elemento.ActualHeight, _Pesquisa_Cliente.MinHeight, Nothing, 100, 0,
                      Sub()
                          Elemento.Height = _Pesquisa_Cliente.MinHeight
                          If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                              ' The host window is resized only when it is a JaltaRioJanela_Host.
                              Janela.Width = _Pesquisa_Cliente.MinWidth
                          End If
                      End Sub, False)
        ' The search is opened only in the width animation's completion callback. It starts at
        ' Opacity 0 and is faded in over 100, so it appears after the screen has grown.
        Animar_Largura(Elemento, Elemento.ActualWidth, _Pesquisa_Cliente.MinWidth, Nothing, 100, 0,
                       Sub()
                           _Pesquisa_Cliente.Opacity = 0
                           _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_De, Text_Cliente.Text, New Thickness(10, 50, 10, 10), Text_Cliente, False, True, True, True, True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Cliente, 100, 0, Nothing, True)
                           Elemento.Width = _Pesquisa_Cliente.MinWidth
                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Cliente.MinHeight
                           End If
                       End Sub, False)

    End Sub
#End Region

#Region "  B O T O E S   d o   C A B E C A L H O "

    ''' <summary>
    ''' The steps run in order: query and validate, write the log entry, then open the report. Any
    ''' exception ends the method before the report step.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim Logo As String = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena


        Dim msg As String = ""

        Dim Controle As Object = Nothing
        Dim Mensagem_pesquisa As String


        Try

            ' Validation failures surface here as exceptions carrying the field name, and the
            ' Catch blocks below map them to controls.
            Controlador.Pesquisar_Saldos_Credito()

            Mensagem_pesquisa = "Imprimiu relatório"
            ' The logged screen follows the same rule as the search kind: customer for
            ' Relatorio_Credito_Cliente_Faturado, supplier for anything else.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro,
                                                  If(Controlador.Tela_Relatorio = Tela_De_Origem.Relatorio_Credito_Cliente_Faturado,
                                                     S9_Classe_Dados.Util.Log.[Enum].Telas.Rel_Credito_Cliente,
                                                     S9_Classe_Dados.Util.Log.[Enum].Telas.Rel_Credito_Fornecedor),
                                                  S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir, Mensagem_pesquisa)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only the two date names are handled. A blank-field exception for any other name
            ' shows nothing but still leaves the method.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Controle = Data_De
                    Data_De.Mensagem_Erro = ex.Message
                    msg = ex.Message
                    ' The date control receives the message as its error text and is passed to the
                    ' dialog as the related control.
                    Dim Dialogo_Data_De As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False,
                            "", Tamanhos_Dialogo_Modal.Dialogo_Peq,
                            Nothing, Controle, False, "", True, False)

                Case "Data Final"
                    Controle = Data_Ate
                    Data_Ate.Mensagem_Erro = ex.Message
                    msg = ex.Message
                    Dim Dialogo_Data_Ate As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False,
                            "", Tamanhos_Dialogo_Modal.Dialogo_Peq,
                            Nothing, Data_Ate, False, "", True, False)

            End Select

            Exit Sub

        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' Only "Filial Acesso" is mapped, to the branch field. Any other field name exits
            ' without a dialog.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Controle = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
                    msg = ex.Message
                    Dim Dialogo_Filial As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False,
                            "", Tamanhos_Dialogo_Modal.Dialogo_Peq,
                            Nothing, Controle, False, "", True, False)
            End Select

            Exit Sub

        Catch ex As Exception

            ' Any other failure shows its message in an error dialog. Controle is still Nothing at
            ' this point.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                    "Erro", ex.Message,
                    Nothing, Nothing, False,
                    "", Tamanhos_Dialogo_Modal.Dialogo_Peq,
                    Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End Try

        ' The spinner is shown first. Task.Run only posts the work back to the dispatcher, so
        ' Abrir_Relatorio_Saldos_Credito_Cliente_Empresa runs on the UI thread after the spinner
        ' is displayed, with focus set to return to btnImprimir.
        Dim Espera As New Espera_Circular()
        Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                    Async Sub()
                        Await Task.Run(Sub()
                                           Me.Dispatcher.BeginInvoke(Sub()
                                                                         S9_Classes.Relatorio.Retorno_Foco = btnImprimir
                                                                         Controlador.Abrir_Relatorio_Saldos_Credito_Cliente_Empresa()
                                                                     End Sub)
                                       End Sub)
                    End Sub, Nothing, True, Nothing)


    End Sub

    ''' <summary>
    ''' Swallows double clicks on the title-bar buttons so they do not reach the host.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
        Exit Sub
    End Sub

#End Region

    ''' <summary>
    ''' Tela_Relatorio decides whether customers or suppliers are searched and which screen is
    ''' logged. The branch starts as the current branch's Ordem.
    ''' </summary>
    Public Sub New(ByVal Tela_Relatorio As S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

        Me.DataContext = Controlador

        Controlador.Tela_Relatorio = Tela_Relatorio

        Controlador.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem

    End Sub

    Private Sub Tela_Rel_Credito_Cliente_Empresa_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key starts out as handled. P without Ctrl and the Case Else branch let keys keep
        ' routing.
        e.Handled = True
        ' Control is read from the keyboard device itself, not from the event arguments.
        Dim controlPressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                If controlPressionado = True Then
                    ' Ctrl+P prints only while the print button is enabled, so a disabled button
                    ' also blocks the shortcut.
                    If btnImprimir.IsEnabled = True Then btnImprimir_Click()

                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' The Static flag limits the initial focus to the first Loaded event, since Loaded can fire
    ''' again each time the element is put back into the visual tree.
    ''' </summary>
    Private Sub Tela_Rel_Credito_Cliente_Empresa_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static _hasFocused As Boolean = False
        If _hasFocused = True Then Exit Sub
        _hasFocused = True


        Text_Filial.Focus()
    End Sub

    ''' <summary>
    ''' Picking an end date clears the start date's error and warning text, but only when an error
    ''' text is present.
    ''' </summary>
    Private Sub Data_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Ate.Data_Selecionada_Changed
        If String.IsNullOrEmpty(Data_De.Mensagem_Erro) = False Then
            Data_De.Mensagem_Erro = ""
            Data_De.Mensagem_Atencao = ""
        End If
    End Sub

End Class
