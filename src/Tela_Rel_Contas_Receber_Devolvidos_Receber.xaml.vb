' Collects the filters for a returned-checks receivables report and binds them to a controller
' that is set as the DataContext. Magnifier clicks on the branch, cash register and customer
' fields open search panels inside Tela_Raiz. The screen animates its own size to fit each panel,
' and also resizes the host window when that window is a JaltaRioJanela_Host; it shrinks back when
' the panel closes or returns a choice. Selected values are written into the controller's detail
' objects, and a cash register can only be searched or typed after a branch is chosen. Printing,
' by button or Ctrl+P, asks the controller to search, and its Pesquisa_Concluida event then shows
' a wait overlay and opens the report.
#Region "Imports"
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classes.Util.Entidades_Expressao
Imports S9_Classes.Util.Entidades_Pesquisa
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Classes.Util.Log
Imports S9_Excecao
#End Region

Public Class Tela_Rel_Contas_Receber_Devolvidos_Receber : Inherits JaltaRioTela_Acoplavel

#Region "Atributos"

    ''' <summary>
    ''' Public and WithEvents so Pesquisa_Concluida is handled below; the same instance is the
    ''' DataContext, so XAML bindings and code-behind read and write the same detail objects.
    ''' </summary>
    Public WithEvents _Controlador As New Classe_Cheques_Devolvidos_Relatorio

    Private WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
    Private WithEvents _Busca_Basico_Caixas As Tela_Busca_Basicos(Of Caixas, Caixas)
    ''' <summary>
    ''' A new instance is assigned on every customer magnifier click; because the field is
    ''' WithEvents, the Handles clause on Terminou_Pesquisa moves to each newly assigned instance
    ''' automatically.
    ''' </summary>
    Private WithEvents _Pesquisa_Clientes As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Animation duration in milliseconds for the close and select resizes of the branch and cash
    ''' register panels, passed through CInt, so 1000 ms; Terminou_Pesquisa declares its own local
    ''' Tempo of 100 that hides this field.
    ''' </summary>
    Private Tempo As Decimal = 1000
    ''' <summary>
    ''' Wait overlay shown while the report opens, and hidden again when printing raises an error.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

#End Region

#Region "Construtor da Classe"

    ''' <summary>
    ''' Setting DataContext after InitializeComponent makes every binding in the XAML resolve
    ''' against _Controlador.
    ''' </summary>
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        DataContext = _Controlador

    End Sub

#End Region

#Region "Detalhes"

#Region "Filiais"

    ''' <summary>
    ''' Opens the branch search, then finds the panel among Tela_Raiz's children so the screen can
    ''' be resized around it when the panel loads and restored when it unloads.
    ''' </summary>
    Private Sub Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial.Clicou_Lupa

        Dim Busca As Tela_Busca_Basicos(Of Filiais, Filiais)

        ' The Thickness passed here is the same 10, 40, 10, 40 used in the worked size example
        ' below; the current text of Filial is handed over as the starting search value.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Caixa, Nothing, Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 40), Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, False, True, True, "")

        ' The match uses GetType Is, so only a panel of exactly this generic type is found; when
        ' none is present, FirstOrDefault yields Nothing and no resize handlers are attached.
        Busca = CType((From telas As UIElement In Tela_Raiz.Children Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais)) Select telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))

        If Busca IsNot Nothing Then
            ' Copied into locals so the lambdas below capture them when the handlers are attached,
            ' rather than reading them when the panel later loads or unloads.
            Dim HostWindow As Window = Janela_Responsavel
            Dim ResizeTarget As FrameworkElement = Me
            ' The height adds the vertical padding and the width adds the horizontal padding. With
            ' a Padding of Left 10, Top 40, Right 10, Bottom 40, height is 392 + 80 = 472 and
            ' width is 508 + 20 = 528.
            Dim TargetHeight As Decimal = CDec(392 + (Busca.Padding.Top + Busca.Padding.Bottom))
            Dim TargetWidth As Decimal = CDec(508 + (Busca.Padding.Right + Busca.Padding.Left))

            ' On unload, the screen animates back to Tela_Raiz's minimum height and width over 100
            ' ms, and each final size is assigned explicitly once its animation ends.
            AddHandler Busca.Unloaded, Sub()
                                           Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() ResizeTarget.Height = Tela_Raiz.MinHeight, True)
                                           Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() ResizeTarget.Width = Tela_Raiz.MinWidth, True)
                                       End Sub
            ' The screen grows to the target size when the panel loads. The host window is resized
            ' only when it is a JaltaRioJanela_Host; any other host keeps its size.
            AddHandler Busca.Loaded, Sub()
                                         Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(TargetHeight), Nothing, 100, 0,
                                                                        Sub()
                                                                            ResizeTarget.Height = TargetHeight
                                                                            If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                HostWindow.Width = TargetWidth
                                                                            End If
                                                                        End Sub, False)
                                         Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(TargetWidth), Nothing, 100, 0,
                                                                         Sub()
                                                                             ResizeTarget.Width = TargetWidth
                                                                             If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                 HostWindow.Height = TargetHeight
                                                                             End If
                                                                         End Sub, False)
                                     End Sub
        End If

    End Sub

    ''' <summary>
    ''' Runs when the branch panel closes without a choice: it sets the panel's minimums to 310 by
    ''' 480, animates the screen to those sizes over Tempo, and fades the panel in once the width
    ''' animation completes.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Fechou_Janela() Handles _Busca_Basico_Filiais.Fechou_Janela

        _Busca_Basico_Filiais.MinHeight = 310
        _Busca_Basico_Filiais.MinWidth = 480

        Dim HostWindow As Window = Janela_Responsavel
        Dim ResizeTarget As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           ResizeTarget.Height = _Busca_Basico_Filiais.MinHeight
                                           If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                               HostWindow.Width = _Busca_Basico_Filiais.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            ' Opacity is forced to 0 first so Exibir fades the
                                            ' panel in from fully transparent rather than from its
                                            ' current opacity.
                                            _Busca_Basico_Filiais.Opacity = 0
                                            Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, CInt(Tempo), 0, Nothing, True)
                                            ResizeTarget.Width = _Busca_Basico_Filiais.MinWidth
                                            If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                HostWindow.Height = _Busca_Basico_Filiais.MinHeight
                                            End If
                                        End Sub, False)

    End Sub

    ''' <summary>
    ''' Copies the first selected branch into the controller: Ordem goes to Valor_Salvar, Codigo to
    ''' Valor_Chave and Nome to Valor_Detalhe. Any further items in the list are ignored, and an
    ''' empty, non-Nothing list makes First throw InvalidOperationException.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Selecionou_Entidade(Entidades_Selecionada As List(Of Filiais)) Handles _Busca_Basico_Filiais.Selecionou_Entidade

        If Not Entidades_Selecionada Is Nothing Then
            ' Desabilita_Buscas is True while the three values are written and is set back to
            ' False only after the last one.
            _Controlador.Detalhe_Filial.Desabilita_Buscas = True
            _Controlador.Detalhe_Filial.Valor_Salvar = Entidades_Selecionada.First.Ordem
            _Controlador.Detalhe_Filial.Valor_Chave = Entidades_Selecionada.First.Codigo
            _Controlador.Detalhe_Filial.Valor_Detalhe = Entidades_Selecionada.First.Nome
            _Controlador.Detalhe_Filial.Desabilita_Buscas = False
        End If

        ' The resize below runs whether or not a selection arrived, so a Nothing list still
        ' restores the 310 by 480 layout.
        _Busca_Basico_Filiais.MinHeight = 310
        _Busca_Basico_Filiais.MinWidth = 480

        Dim HostWindow As Window = Janela_Responsavel
        Dim ResizeTarget As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           ResizeTarget.Height = _Busca_Basico_Filiais.MinHeight
                                           If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                               HostWindow.Width = _Busca_Basico_Filiais.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            _Busca_Basico_Filiais.Opacity = 0
                                            Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, CInt(Tempo), 0, Nothing, True)
                                            ResizeTarget.Width = _Busca_Basico_Filiais.MinWidth
                                            If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                HostWindow.Height = _Busca_Basico_Filiais.MinHeight
                                            End If
                                        End Sub, False)

    End Sub

#End Region

#Region "Caixas"

    ''' <summary>
    ''' Requires a branch before a cash register can be searched, then opens the cash register panel
    ''' and attaches the same load and unload resizing that the branch search uses.
    ''' </summary>
    Private Sub Caixa_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Caixa.Clicou_Lupa

        Dim Busca As Tela_Busca_Basicos(Of Caixas, Caixas)

        ' OrElse short-circuits, so the comparison with 0 only runs when Valor_Salvar is not
        ' Nothing; both an empty value and 0 count as no branch.
        If _Controlador.Detalhe_Filial.Valor_Salvar Is Nothing OrElse _Controlador.Detalhe_Filial.Valor_Salvar = 0 Then
            Filial.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Filial.Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Filial, Nothing, "", TextAlignment.Center, False, True, False)
            ' Returning here leaves the cash register search unopened, and the dialog is given
            ' Filial as its control argument.
            Return
        End If

        _Controlador.Detalhe_Caixa.Selecionar(Tela_Raiz, Tela_Em_Si, "Caixas - Busca", Cliente, Nothing, Caixa.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 40), Caixa, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")

        Busca = CType((From telas As UIElement In Tela_Raiz.Children Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Caixas, Caixas)) Select telas).FirstOrDefault, Tela_Busca_Basicos(Of Caixas, Caixas))

        If Busca IsNot Nothing Then
            Dim HostWindow As Window = Janela_Responsavel
            Dim ResizeTarget As FrameworkElement = Me
            ' Same target size as the branch panel: 392 plus the vertical padding, and 508 plus
            ' the horizontal padding.
            Dim TargetHeight As Decimal = CDec(392 + (Busca.Padding.Top + Busca.Padding.Bottom))
            Dim TargetWidth As Decimal = CDec(508 + (Busca.Padding.Right + Busca.Padding.Left))

            AddHandler Busca.Unloaded, Sub()
                                           Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() ResizeTarget.Height = Tela_Raiz.MinHeight, True)
                                           Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() ResizeTarget.Width = Tela_Raiz.MinWidth, True)
                                       End Sub
            AddHandler Busca.Loaded, Sub()
                                         Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(TargetHeight), Nothing, 100, 0,
                                                                        Sub()
                                                                            ResizeTarget.Height = TargetHeight
                                                                            If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                HostWindow.Width = TargetWidth
                                                                            End If
                                                                        End Sub, False)
                                         Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(TargetWidth), Nothing, 100, 0,
                                                                         Sub()
                                                                             ResizeTarget.Width = TargetWidth
                                                                             If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                 HostWindow.Height = TargetHeight
                                                                             End If
                                                                         End Sub, False)
                                     End Sub
        End If

    End Sub

    Private Sub _Busca_Basico_Caixas_Fechou_Janela() Handles _Busca_Basico_Caixas.Fechou_Janela

        _Busca_Basico_Caixas.MinHeight = 310
        _Busca_Basico_Caixas.MinWidth = 480

        Dim HostWindow As Window = Janela_Responsavel
        Dim ResizeTarget As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(_Busca_Basico_Caixas.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           ResizeTarget.Height = _Busca_Basico_Caixas.MinHeight
                                           If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                               HostWindow.Width = _Busca_Basico_Caixas.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(_Busca_Basico_Caixas.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            _Busca_Basico_Caixas.Opacity = 0
                                            Extensoes_Opacidade.Exibir(_Busca_Basico_Caixas, CInt(Tempo), 0, Nothing, True)
                                            ResizeTarget.Width = _Busca_Basico_Caixas.MinWidth
                                            If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                HostWindow.Height = _Busca_Basico_Caixas.MinHeight
                                            End If
                                        End Sub, False)

    End Sub

    ''' <summary>
    ''' Same mapping as the branch selection, applied to Detalhe_Caixa: Ordem, Codigo and Nome from
    ''' the first item only.
    ''' </summary>
    Private Sub _Busca_Basico_Caixas_Selecionou_Entidade(Entidades_Selecionada As List(Of Caixas)) Handles _Busca_Basico_Caixas.Selecionou_Entidade

        If Not Entidades_Selecionada Is Nothing Then
            _Controlador.Detalhe_Caixa.Desabilita_Buscas = True
            _Controlador.Detalhe_Caixa.Valor_Salvar = Entidades_Selecionada.First.Ordem
            _Controlador.Detalhe_Caixa.Valor_Chave = Entidades_Selecionada.First.Codigo
            _Controlador.Detalhe_Caixa.Valor_Detalhe = Entidades_Selecionada.First.Nome
            _Controlador.Detalhe_Caixa.Desabilita_Buscas = False
        End If

        _Busca_Basico_Caixas.MinHeight = 310
        _Busca_Basico_Caixas.MinWidth = 480

        Dim HostWindow As Window = Janela_Responsavel
        Dim ResizeTarget As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(_Busca_Basico_Caixas.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           ResizeTarget.Height = _Busca_Basico_Caixas.MinHeight
                                           If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                               HostWindow.Width = _Busca_Basico_Caixas.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(_Busca_Basico_Caixas.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            _Busca_Basico_Caixas.Opacity = 0
                                            Extensoes_Opacidade.Exibir(_Busca_Basico_Caixas, CInt(Tempo), 0, Nothing, True)
                                            ResizeTarget.Width = _Busca_Basico_Caixas.MinWidth
                                            If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                HostWindow.Height = _Busca_Basico_Caixas.MinHeight
                                            End If
                                        End Sub, False)

    End Sub

    ''' <summary>
    ''' Blocks typing into Caixa while no branch is set. Setting e.Handled stops the character from
    ''' reaching the text box, and the dialog reappears on every keystroke until a branch is chosen.
    ''' </summary>
    Private Sub Caixa_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Caixa.PreviewTextInput

        If _Controlador.Detalhe_Filial.Valor_Salvar Is Nothing OrElse _Controlador.Detalhe_Filial.Valor_Salvar = 0 Then
            Dim Mensagem As String = "O campo 'Filial' deve ser preenchido."
            Filial.Mensagem_Erro = Mensagem
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Filial, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
        End If

    End Sub

#End Region

#Region "Clientes"

    ''' <summary>
    ''' Builds a fresh customer search each time, with three layouts, and opens it only after the
    ''' screen has grown to the search's minimum size. Photos are searched only in the
    ''' Busca_Completa_CliFor layout, both at start and after any template change.
    ''' </summary>
    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente.Clicou_Lupa

        Dim DurationMs As Decimal = 100
        _Pesquisa_Clientes = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                                                     {"Busca_Simples_CliFor",
                                                                                                                                         "Busca_Media_CliFor",
                                                                                                                                         "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome",
                                                                                                                                         New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Clientes.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                            _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                        End Sub
        _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = _Pesquisa_Clientes.Layout_Inicial = "Busca_Completa_CliFor"
        With _Pesquisa_Clientes.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False

            .Todos_Ativo_Inativo = False
            .Registros_Pagina = 3

            .Ativo = True

        End With

        Dim HostWindow As Window = Janela_Responsavel
        Dim ResizeTarget As FrameworkElement = Me

        ' Unlike the branch and cash register flows, the resize runs first here, and Abrir_Selecao
        ' is called inside the width animation's completion, so the panel appears only after the
        ' screen has widened.
        Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(_Pesquisa_Clientes.Altura_Minima), Nothing, CInt(DurationMs), 0,
                                       Sub()
                                           ResizeTarget.Height = _Pesquisa_Clientes.Altura_Minima
                                           If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                               HostWindow.Width = _Pesquisa_Clientes.Largura_Minima
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(_Pesquisa_Clientes.Largura_Minima), Nothing, CInt(DurationMs), 0,
                                        Sub()
                                            _Pesquisa_Clientes.Opacity = 0
                                            ' cboOrdem and the current Cliente text are passed in.
                                            ' The panel was made transparent on the line before,
                                            ' so the Exibir call that follows fades it in.
                                            _Pesquisa_Clientes.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, cboOrdem, Cliente.Text, New Thickness(40, 40, 40, 40), Cliente, False, True, True, True, True)
                                            Extensoes_Opacidade.Exibir(_Pesquisa_Clientes, CInt(DurationMs), 0, Nothing, True)
                                            ResizeTarget.Width = _Pesquisa_Clientes.Largura_Minima
                                            If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                HostWindow.Height = _Pesquisa_Clientes.Altura_Minima
                                            End If
                                        End Sub, False)

    End Sub

    ''' <summary>
    ''' Shrinks the screen back to Tela_Raiz's minimums over 100 ms, then either returns focus to
    ''' Cliente or stores the chosen customer.
    ''' </summary>
    Private Sub _Pesquisa_Clientes_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Clientes.Terminou_Pesquisa

        Dim Tempo As Decimal = 100
        Dim Janela As Window

        Janela = Janela_Responsavel
        Dim ResizeTarget As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(ResizeTarget, CInt(ResizeTarget.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Tempo), 0, Sub() ResizeTarget.Height = Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(ResizeTarget, CInt(ResizeTarget.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Tempo), 0, Sub() ResizeTarget.Width = Tela_Raiz.MinWidth, True)

        ' Or evaluates both operands, which is harmless with two Booleans; a cancelled search and
        ' a missing entity are handled the same way.
        If Cancelado Or Entidade_Selecionada Is Nothing Then
            Cliente.Focus()
        Else
            ' Only Valor_Salvar is set, from Ordem. The CType to Cli_For throws
            ' InvalidCastException at run time if the returned object cannot be converted to that
            ' type.
            _Controlador.Detalhe_Cli_For.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
        End If

    End Sub

#End Region

#End Region

#Region "Eventos da Tela"

    ''' <summary>
    ''' Marks every key as handled up front, then releases the keys this screen does not act on, so
    ''' they keep routing.
    ''' </summary>
    Private Sub Tela_Rel_Contas_Receber_Devolvidos_Receber_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True
        ' Masking with Control means Ctrl+Shift+P also counts as Ctrl+P.
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl Then
                    ' With the button disabled, Ctrl+P still stays handled, so the keystroke is
                    ' consumed without printing.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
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
    ''' Loaded can fire more than once, for example when the element is re-attached. The Static flag
    ''' lives per instance, so focus moves to Filial only on the first load.
    ''' </summary>
    Private Sub Tela_Rel_Contas_Receber_Devolvidos_Receber_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static _focusSet As Boolean = False

        If _focusSet Then Return
        _focusSet = True

        Filial.Focus()

    End Sub

    Private Sub B_Ajuda_Relatorio_Cheques_Devolvidos_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Relatorio_Cheques_Devolvidos.MouseUp

        Static _ajudaRelatorio As Ajuda_Cheques_Devolvidos_Relatorio

        ' A new help popup is created only when none exists or the previous one is closed, so
        ' clicks made while it is open do nothing.
        If _ajudaRelatorio Is Nothing OrElse _ajudaRelatorio.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaRelatorio = New Ajuda_Cheques_Devolvidos_Relatorio
            _ajudaRelatorio.Mostrar(Me, B_Ajuda_Relatorio_Cheques_Devolvidos, Nothing)
        End If

    End Sub

#End Region

#Region "Relatório"

    ''' <summary>
    ''' The Handles clause accepts a parameterless method, which lets the KeyDown handler call it
    ''' directly. It clears earlier field errors, stops outside Corporate editions, and asks the
    ''' controller to search; the report itself opens from Pesquisa_Concluida.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim Controle As Object
        Dim Janela_Dialogo As Dialogo
        Dim Descricao As String

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        ' When Corporate is not enabled, the method returns right after creating the notice, and
        ' no search or log entry happens.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Janela_Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate/Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, btnImprimir, False, "", True, False)
            Return
        End If

        Controle = btnImprimir

        Try
            _Controlador.Pesquisar_Cheques_Devolvidos()
            Descricao = "Imprimiu relatório"
            ' The log entry is written as soon as Pesquisar_Cheques_Devolvidos returns without
            ' throwing.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro, S9_Classe_Dados.Util.Log.[Enum].Telas.Relatorio_Cheques_Devolvidos, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir, Descricao)
        Catch Erro_Campo As Excecoes.Validacao.Campo_Incorreto
            ' Only a field named "Filial Acesso" moves the dialog's focus target to Filial and
            ' marks its error; any other field name leaves btnImprimir as the target.
            Select Case Erro_Campo.Nome_Campo
                Case "Filial Acesso"
                    Controle = Filial
                    Filial.Mensagem_Erro = Erro_Campo.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Erro_Campo.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
            ' The wait overlay is hidden on both error paths, so a failed search does not leave it
            ' on screen.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        Catch Erro As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Erro.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Receives the search result from the controller. An exception is shown and stops the flow;
    ''' otherwise the wait overlay is shown and the report is opened.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        e.Handled = True

        If e.Exception IsNot Nothing Then
            ' The callback moves keyboard focus to the next element in tab order.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                           Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Return
        End If

        Dim Controle As Object = btnImprimir
        Dim Filtros As String = ""
        Dim Logotipo As String = ""
        Logotipo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
        Dim Quantidade As Integer = _Controlador.Lista.Count

        ' After the overlay is shown, the callback runs Task.Run, which only posts back to the
        ' Dispatcher, so Abrir_Relatorio still runs on the UI thread but after the overlay has had
        ' a chance to render. The Await finishes once the post is queued, not when the report has
        ' opened.
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                                     Async Sub()
                                         Await Task.Run(Sub()
                                                            Dispatcher.BeginInvoke(Sub()
                                                                                       ' Set before Abrir_Relatorio so the report returns
                                                                                       ' focus to the print button.
                                                                                       Relatorio.Retorno_Foco = btnImprimir
                                                                                       _Controlador.Abrir_Relatorio()
                                                                                   End Sub)
                                                        End Sub)
                                     End Sub, Nothing, True, Nothing)

    End Sub

#End Region

End Class
