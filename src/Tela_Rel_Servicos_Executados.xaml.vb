' Drives the services-executed report screen: it collects a branch, a technician, a client and a
' service through pop-up searches, then asks the controller to run the report query and opens the
' report when that query finishes. Each magnifier click builds a search pop-up, presets its
' filter, grows this screen to the pop-up's minimum size and opens the pop-up inside Tela_Raiz.
' The pop-up's completion event shrinks the screen back to Tela_Raiz's minimum size and copies
' Ordem, Codigo and Nome into the matching Detalhe_* object on Controlador. Printing calls
' Pesquisar_Servicos_Executados and turns validation exceptions into a dialog that focuses the
' offending field. The report itself opens from the controller's Pesquisa_Concluida event, not
' from the click.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Rel_Servicos_Executados

    ''' <summary>
    ''' Report controller shared by every handler here. It is also the DataContext, its Detalhe_*
    ''' objects receive each selection, and its Pesquisa_Concluida event is handled at the end of
    ''' this class.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Servicos_Executados_Relatorios

    ''' <summary>
    ''' These search pop-ups are replaced with a new instance on each magnifier click. Because the
    ''' fields are WithEvents, assigning a new instance moves the Terminou_Pesquisa handlers from
    ''' the old pop-up to the new one, so only the latest search reports back.
    ''' </summary>
    Dim WithEvents _Pesquisa_Clientes As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Dim WithEvents _Pesquisa_Tecnico As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' Its Fechou_Janela and Selecionou_Entidade events are handled in the Busca Filial region. The
    ''' branch search itself is opened through Detalhe_Filial.Selecionar.
    ''' </summary>
    Dim WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
    ''' <summary>
    ''' Wait indicator that Controlador_Pesquisa_Concluida shows before opening the report. The
    ''' general Exception handler in B_Imprimir_Click hides it.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Passed as the animation duration argument in the branch pop-up handlers. The other searches
    ''' pass 100 in that position.
    ''' </summary>
    Dim Tempo As Decimal = 1000
    Dim WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Public Sub New()

        InitializeComponent()

        ' Setting DataContext lets the XAML bindings read and write the controller's properties
        ' directly, including the Detalhe_* fields that the selection handlers fill.
        Me.DataContext = Controlador

    End Sub

#Region "Teclas de Atalhos"

    '' CRIADA POR PADRÃO - NÃO APAGAR
    Private Sub Tela_Rel_Servicos_Executados_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The event is marked handled first, and each branch that does not use the key sets it
        ' back to False so the key still reaches the focused control.
        e.Handled = True

        ' Masking Modifiers with Control leaves True whenever Ctrl is held, even together with
        ' Shift or Alt.
        Dim Key_CTL As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key

            Case Key.P

                If Key_CTL Then

                    ' The IsEnabled check stops Ctrl+P from printing while the button is disabled.
                    If B_Imprimir.IsEnabled Then
                        B_Imprimir_Click()
                    End If

                Else
                    ' A P pressed without Ctrl is passed on, so it can still be typed into text
                    ' fields.
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes the screen through the control-buttons bar.
                Botoes_Controle_Tela.Fechar()

            Case Else
                ' Every other key is left unhandled and continues routing as usual.
                e.Handled = False

        End Select

    End Sub

#End Region



    '================================================================================
    ' Evento       : Foco Inicial
    ' Data Criação : 19/02/2020
    ' Descrição    : Foco Inicial na lupa da Filial
    '================================================================================
    Private Sub Tela_Rel_Servicos_Executados_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Loaded fires again whenever the element is put back into a visual tree. The Static flag
        ' keeps its value across calls, so the initial focus on Busca_Filial is set only the first
        ' time.
        Static inicializada As Boolean = False
        If inicializada Then Exit Sub
        inicializada = True
        Busca_Filial.Focus()

    End Sub

#Region "Busca Técnico"

    '================================================================================
    ' Evento       : Clicou Lupa Tecnico
    ' Data Criação : 27/04/2020
    ' Descrição    : Abre a Tela de Funcionários para buscar Técnico
    '================================================================================
    Private Sub Busca_Tecnico_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Tecnico.Clicou_Lupa

        ' A new technician pop-up is built on each click. It offers three templates (simple,
        ' medium and complete), uses Nome as its field and starts on the "Últimos Acessados" list.
        _Pesquisa_Tecnico = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Técnicos - Busca",
                                                                 {"Busca_Simples_Funcionarios",
                                                                  "Busca_Media_Funcionarios",
                                                                  "Busca_Completa_Funcionarios"},
                                                                 "Estilo_Expander_Busca_Movimento",
                                                                 "Estilo_Borda_Externa_Movimento",
                                                                 "Nome",
                                                                 New Tela_Funcionarios_Busca_Filtro,
                                                                 Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                 Ambiente.Versao_Shop.Padrao,
                                                                 New Classe_Funcionarios(False, False),
                                                                 Nothing, Nothing, "", Nothing)

        ' Limpar_Propriedades runs first so the flags that follow are the only filter state. The
        ' list is limited to active technicians, three records per page.
        With _Pesquisa_Tecnico.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tecnico = True
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' Photos are loaded only while the complete template is shown. Switching to the simple or
        ' medium template sets Pesquisar_Fotos back to False.
        AddHandler _Pesquisa_Tecnico.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           _Pesquisa_Tecnico.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                       End Sub

        Dim Janela As Window = Janela_Responsavel
        Dim Element As FrameworkElement = Me

        ' The screen first animates its height to the popup's minimum, then its width. When it is
        ' hosted in JaltaRioJanela_Host, the window itself is resized as well.
        Animar_Altura(Element, CInt(Element.ActualHeight), CInt(_Pesquisa_Tecnico.Altura_Minima), Nothing, 100, 0,
                      Sub()
                          Element.Height = _Pesquisa_Tecnico.Altura_Minima
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Tecnico.Largura_Minima
                          End If
                      End Sub, False)

        Animar_Largura(Element, CInt(Element.ActualWidth), CInt(_Pesquisa_Tecnico.Largura_Minima), Nothing, 100, 0,
                       Sub()
                           _Pesquisa_Tecnico.Opacity = 0
                           ' The pop-up opens only when the width animation finishes. Its Opacity
                           ' is set to 0 first, so Exibir fades it in instead of it appearing at
                           ' full opacity. The control passed after Tela_Em_Si follows the field
                           ' order Filial, Serviço, Cliente, Técnico, Data Inicial across the
                           ' handlers here.
                           _Pesquisa_Tecnico.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, DatePicker_Data_Inicial, Busca_Tecnico.Text, New Thickness(10, 40, 10, 10), Busca_Tecnico, False, True, True, True, True)
                           Extensoes_Opacidade.Exibir(_Pesquisa_Tecnico, 100, 0, Nothing, True)
                           Element.Width = _Pesquisa_Tecnico.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Tecnico.Altura_Minima
                           End If
                       End Sub, False)

    End Sub

    '================================================================================
    ' Evento       : Terminou Pesquisa Tecnico
    ' Data Criação : 27/04/2020
    ' Descrição    : Pega os dados selecionados na tela de funcionários
    '================================================================================
    Private Sub _Pesquisa_Tecnico_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Tecnico.Terminou_Pesquisa

        Dim Acelerador As Decimal = 100
        Dim Element As FrameworkElement = Me

        ' The screen shrinks back to Tela_Raiz's minimum size on every completion, whether the
        ' search was cancelled or not. The final size is set in the completion callbacks.
        Animar_Altura(Element, CInt(Element.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Acelerador), 0, Sub() Element.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Element, CInt(Element.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Acelerador), 0, Sub() Element.Width = Tela_Raiz.MinWidth, True)

        If Cancelado = False Then
            If Entidade_Selecionada IsNot Nothing Then
                ' Desabilita_Buscas is True while the three values are written and False again
                ' afterwards, so whatever that flag suppresses in the detail object covers all
                ' three assignments.
                With Controlador.Detalhe_Tecnico
                    .Desabilita_Buscas = True
                    ' The mapping is Ordem to Valor_Salvar, Codigo to Valor_Chave and Nome to
                    ' Valor_Detalhe. The other selection handlers use the same mapping.
                    .Valor_Salvar = Entidade_Selecionada.Ordem
                    .Valor_Chave = Entidade_Selecionada.Codigo
                    .Valor_Detalhe = Entidade_Selecionada.Nome
                    .Desabilita_Buscas = False
                End With
            End If
        End If

    End Sub

#End Region

#Region "Clicou Lupa Servico"

    '================================================================================
    ' Evento       : Clicou Lupa Servico
    ' Data Criação : 27/04/2020
    ' Descrição    : Abre a Tela de Serviço para buscar
    '================================================================================
    Private Sub Busca_Servico_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Servico.Clicou_Lupa

        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Serviços - Busca",
                                                              {"Busca_Simples_ProdServ",
                                                               "Busca_Media_ProdServ",
                                                               "Busca_Completa_ProdServ"},
                                                               "Estilo_Expander_Busca_Movimento",
                                                               "Estilo_Borda_Externa_Movimento",
                                                               "Nome",
                                                               New Tela_ProdServ_Busca_Filtro,
                                                               Nothing, Nothing, False, False,
                                                               New UC_ProdServ_Filtro_Texto_Adicional,
                                                               "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                               Ambiente.Versao_Shop.Padrao,
                                                               New Classe_ProdServ(False, False),
                                                               Nothing, Nothing, "", Nothing)
        ' Unlike the other searches, this filter is not cleared first. Only the six product types
        ' are set, and only Tipo_Servico is True, so the list is limited to services.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro

            .Tipo_Edicao = False
            .Tipo_Grade = False
            .Tipo_Lote = False
            .Tipo_Normal = False
            .Tipo_Serie = False
            .Tipo_Servico = True

        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Element As FrameworkElement = Me

        Animar_Altura(Element, CInt(Element.ActualHeight), CInt(_Pesquisa_Prod_Serv.Altura_Minima), Nothing, 100, 0,
                      Sub()
                          Element.Height = _Pesquisa_Prod_Serv.Altura_Minima
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                          End If
                      End Sub, False)

        Animar_Largura(Element, CInt(Element.ActualWidth), CInt(_Pesquisa_Prod_Serv.Largura_Minima), Nothing, 100, 0,
                       Sub()
                           _Pesquisa_Prod_Serv.Opacity = 0
                           ' Here the chamfer argument comes from
                           ' Botoes_Controle_Tela.Mostrar_Chanfro, while the technician and client
                           ' pop-ups pass True.
                           _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Busca_Cliente, Busca_Servico.Text, New Thickness(10, 40, 10, 10), Busca_Servico, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                           Extensoes_Opacidade.Exibir(_Pesquisa_Prod_Serv, 100, 0, Nothing, True)
                           Element.Width = _Pesquisa_Prod_Serv.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                           End If
                       End Sub, False)

    End Sub

    '================================================================================
    ' Evento       : Terminou_Pesquisa1
    ' Data Criação : 19/02/2020
    ' Descrição    : Preenche o valor do Campo Serviço após terminar Seleção
    '================================================================================
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa1(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        Dim Acelerador As Decimal = 100
        Dim Element As FrameworkElement = Me

        ' As with the technician search, the shrink runs before the cancel check, so a cancelled
        ' search still restores the screen size.
        Animar_Altura(Element, CInt(Element.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Acelerador), 0, Sub() Element.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Element, CInt(Element.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Acelerador), 0, Sub() Element.Width = Tela_Raiz.MinWidth, True)

        If Cancelado = False Then
            If Entidade_Selecionada IsNot Nothing Then

                ' A cancelled or empty result leaves Detalhe_Produto as it was.
                With Controlador.Detalhe_Produto
                    .Desabilita_Buscas = True
                    .Valor_Salvar = Entidade_Selecionada.Ordem
                    .Valor_Chave = Entidade_Selecionada.Codigo
                    .Valor_Detalhe = Entidade_Selecionada.Nome
                    .Desabilita_Buscas = False
                End With

            End If
        End If

    End Sub

#End Region

#Region "Cliente"

    '================================================================================
    ' Evento       : Clicou Lupa Cliente
    ' Data Criação : 19/02/2020
    ' Descrição    : Abre a Tela Tela_Cli_For
    '================================================================================
    Private Sub Busca_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Cliente.Clicou_Lupa

        ' Acelerador is the duration argument for both animations and for the fade-in of this
        ' pop-up.
        Dim Acelerador As Decimal = 100

        _Pesquisa_Clientes = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                               {"Busca_Simples_CliFor",
                                                                "Busca_Media_CliFor",
                                                                "Busca_Completa_CliFor"},
                                                               "Estilo_Expander_Busca_Movimento",
                                                               "Estilo_Borda_Externa_Movimento",
                                                               "Nome",
                                                               New CustomerSupplierSearchFilterView,
                                                               Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                               Ambiente.Versao_Shop.Padrao,
                                                               New Classe_Cli_For(False, False),
                                                               Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Clientes.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                            _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                        End Sub

        ' The initial photo setting comes from Layout_Inicial, because Alterou_Template fires only
        ' on later template changes.
        _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = (_Pesquisa_Clientes.Layout_Inicial = "Busca_Completa_CliFor")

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

        Dim Janela As Window = Janela_Responsavel
        Dim Element As FrameworkElement = Me

        Animar_Altura(Element, CInt(Element.ActualHeight), CInt(_Pesquisa_Clientes.Altura_Minima), Nothing, CInt(Acelerador), 0,
                      Sub()
                          Element.Height = _Pesquisa_Clientes.Altura_Minima
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Clientes.Largura_Minima
                          End If
                      End Sub, False)

        Animar_Largura(Element, CInt(Element.ActualWidth), CInt(_Pesquisa_Clientes.Largura_Minima), Nothing, CInt(Acelerador), 0,
                       Sub()
                           _Pesquisa_Clientes.Opacity = 0
                           _Pesquisa_Clientes.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Busca_Tecnico, Busca_Cliente.Text, New Thickness(10, 40, 10, 10), Busca_Cliente, False, True, True, True, True)
                           Extensoes_Opacidade.Exibir(_Pesquisa_Clientes, CInt(Acelerador), 0, Nothing, True)
                           Element.Width = _Pesquisa_Clientes.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Clientes.Altura_Minima
                           End If
                       End Sub, False)

    End Sub

    '================================================================================
    ' Evento       : Terminou Pesquisa Clientes
    ' Data Criação : 19/02/2020
    ' Descrição    : Preenche o valor do Campo Cliente após terminar Seleção
    '================================================================================
    Private Sub Busca_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Clientes.Terminou_Pesquisa

        Dim Element As FrameworkElement = Me

        Animar_Altura(Element, CInt(Element.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Element.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Element, CInt(Element.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Element.Width = Tela_Raiz.MinWidth, True)

        ' A null entity is checked before Cancelado, so either one returns after the shrink. This
        ' handler writes the three values without toggling Desabilita_Buscas.
        If Entidade_Selecionada Is Nothing Then Exit Sub
        If Cancelado Then Exit Sub

        With Controlador.Detalhe_Cliente
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Nome
        End With

    End Sub

#End Region

#Region "Busca Filial"

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        ' The branch search is opened by Detalhe_Filial.Selecionar, not by a field of this class.
        ' Its pop-up instance therefore has to be found in Tela_Raiz.Children afterwards.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Busca_Servico, Nothing, Busca_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                              New Thickness(10, 40, 10, 10), Busca_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        ' The exact-type comparison matches only Tela_Busca_Basicos(Of Filiais, Filiais) and not
        ' subclasses. FirstOrDefault takes the first match, or Nothing when none is present.
        Dim Tela_Busca_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais) = CType((From telas As UIElement In Tela_Raiz.Children
                                                                                  Where telas.GetType() = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                                                                  Select telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))

        ' If no pop-up was added, no resize handlers are attached and the screen keeps its size.
        If Tela_Busca_Filiais Is Nothing Then Exit Sub

        Dim Janela As Window = Janela_Responsavel
        Dim Element As FrameworkElement = Me
        ' The target size is a fixed 392 × 508 plus the pop-up's padding. For example, with a
        ' padding of 10 on every side, Altura = 392 + 20 = 412 and Largura = 508 + 20 = 528.
        Dim Altura As Decimal = CDec(392 + (Tela_Busca_Filiais.Padding.Top + Tela_Busca_Filiais.Padding.Bottom))
        Dim Largura As Decimal = CDec(508 + (Tela_Busca_Filiais.Padding.Right + Tela_Busca_Filiais.Padding.Left))

        ' When the pop-up leaves the tree, the screen returns to Tela_Raiz's minimum size. The
        ' lambdas capture Element and the pop-up, so these handlers need no field.
        AddHandler Tela_Busca_Filiais.Unloaded, Sub()
                                                    Animar_Altura(Element, CInt(Element.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Element.Height = Tela_Raiz.MinHeight, True)
                                                    Animar_Largura(Element, CInt(Element.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Element.Width = Tela_Raiz.MinWidth, True)
                                                End Sub

        ' On load, the screen grows to Altura × Largura, and a JaltaRioJanela_Host window is
        ' resized with it.
        AddHandler Tela_Busca_Filiais.Loaded, Sub()
                                                  Animar_Altura(Element, CInt(Element.ActualHeight), CInt(Altura), Nothing, 100, 0,
                                                                Sub()
                                                                    Element.Height = CDbl(Altura)
                                                                    If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                        Janela.Width = CDbl(Largura)
                                                                    End If
                                                                End Sub, False)
                                                  Animar_Largura(Element, CInt(Element.ActualWidth), CInt(Largura), Nothing, 100, 0,
                                                                 Sub()
                                                                     Element.Width = CDbl(Largura)
                                                                     If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                         Janela.Height = CDbl(Altura)
                                                                     End If
                                                                 End Sub, False)
                                              End Sub

    End Sub

    ''' <summary>
    ''' On close, the pop-up's minimum size is reset to 310 × 480 and this screen is animated to
    ''' that size with the Tempo duration.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Fechou_Janela() Handles _Busca_Basico_Filiais.Fechou_Janela

        With _Busca_Basico_Filiais

            .MinHeight = 310
            .MinWidth = 480

        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Element As FrameworkElement = Me

        Animar_Altura(Element, CInt(Element.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, CInt(Tempo), 0,
                      Sub()
                          Element.Height = _Busca_Basico_Filiais.MinHeight
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Busca_Basico_Filiais.MinWidth
                          End If
                      End Sub, False)

        Animar_Largura(Element, CInt(Element.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, CInt(Tempo), 0,
                       Sub()
                           ' In the width callback, the branch pop-up's Opacity is set to 0 and
                           ' Exibir is called on it with Tempo.
                           _Busca_Basico_Filiais.Opacity = 0
                           Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, CInt(Tempo), 0, Nothing, True)
                           Element.Width = _Busca_Basico_Filiais.MinWidth
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Busca_Basico_Filiais.MinHeight
                           End If
                       End Sub, False)

    End Sub

    ''' <summary>
    ''' Only the first entity in the list is used. An empty but non-null list makes First throw
    ''' InvalidOperationException before any value is written.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Selecionou_Entidade(Entidades_Selecionada As System.Collections.Generic.List(Of Filiais)) Handles _Busca_Basico_Filiais.Selecionou_Entidade

        With Controlador

            ' This reads as (Entidades_Selecionada Is Nothing) = False, so the block runs only for
            ' a non-null list.
            If Entidades_Selecionada Is Nothing = False Then

                With .Detalhe_Filial
                    .Desabilita_Buscas = True
                    .Valor_Salvar = Entidades_Selecionada.First.Ordem
                    .Valor_Chave = Entidades_Selecionada.First.Codigo
                    .Valor_Detalhe = Entidades_Selecionada.First.Nome
                    .Desabilita_Buscas = False
                End With

            End If

        End With

        ' Whether or not a branch was copied, the same 310 × 480 reset and animation as in
        ' Fechou_Janela follow.
        With _Busca_Basico_Filiais

            .MinHeight = 310
            .MinWidth = 480

        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Element As FrameworkElement = Me

        Animar_Altura(Element, CInt(Element.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, CInt(Tempo), 0,
                      Sub()
                          Element.Height = _Busca_Basico_Filiais.MinHeight
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Busca_Basico_Filiais.MinWidth
                          End If
                      End Sub, False)

        Animar_Largura(Element, CInt(Element.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, CInt(Tempo), 0,
                       Sub()
                           _Busca_Basico_Filiais.Opacity = 0
                           Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, CInt(Tempo), 0, Nothing, True)
                           Element.Width = _Busca_Basico_Filiais.MinWidth
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Busca_Basico_Filiais.MinHeight
                           End If
                       End Sub, False)

    End Sub

#End Region

#Region "Métodos"

    '================================================================================
    ' Evento       : B_Imprimir
    ' Data Criação : 19/02/2020
    ' Descrição    : Pesquisa os Serviços Executados para o Relatório
    '================================================================================
    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click

        ' Holds the control that the warning dialog receives as its element argument. It stays
        ' Nothing when the field name matches no case.
        Dim Objeto_Focus As Object = Nothing

        Try

            ' Validation failures are thrown from this call and caught below. A successful query
            ' is reported through Pesquisa_Concluida, which opens the report.
            Controlador.Pesquisar_Servicos_Executados()

            ' The log entry is written only when Pesquisar_Servicos_Executados returns without
            ' throwing. Its text is built from the name of Controlador.Tipo_Relatorio.
            Dim Mensagem_Log As String = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio)
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.MOVIMENTOS,
                                                 S9_Classe_Dados.Util.Log.[Enum].Telas.RELATORIO_SERVICOS_EXECUTADOS,
                                                 S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.OUTRO,
                                                 Mensagem_Log)

        Catch ex As Campo_Obrigatorio_Branco

            ' Nome_Campo selects which field gets Mensagem_Erro and is passed to the dialog. Names
            ' other than Filial, Data Inicial and Data Final still show the dialog, with no field
            ' marked.
            Select Case ex.Nome_Campo

                Case "Filial"

                    Objeto_Focus = Me.Busca_Filial
                    Busca_Filial.Mensagem_Erro = ex.Message

                Case "Data Inicial"

                    Objeto_Focus = DatePicker_Data_Inicial
                    DatePicker_Data_Inicial.Mensagem_Erro = ex.Message

                Case "Data Final"

                    Objeto_Focus = DatePicker_Data_Final
                    DatePicker_Data_Final.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, CType(Objeto_Focus, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Campo_Incorreto

            ' Only "Filial Acesso" leads to a dialog, which is passed Busca_Filial as its element.
            Select Case ex.Nome_Campo

                Case "Filial Acesso"

                    Objeto_Focus = Me.Busca_Filial
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, CType(Objeto_Focus, UIElement), Nothing, "", TextAlignment.Center, False, True, False)

            End Select

        Catch ex As Exception

            ' Any other exception is shown with the title "Erro", and Tela_Espera is hidden with
            ' Ocultar_Tela.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

        End Try

    End Sub

    '================================================================================
    ' Evento       : Pesquisa Concluida
    ' Data Criação : 19/02/2020
    ' Descrição    : Abre o Frame de Relatórios
    '================================================================================
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' The event is marked handled here in both the success and failure branches.
        e.Handled = True

        ' A null Exception means the query succeeded. Otherwise its message is shown as a warning.
        If e.Exception Is Nothing Then

            ' The wait screen is shown over Tela_Raiz, and the Async callback given to Exibir_Tela
            ' is what opens the report.
            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                        Async Sub()
                            ' Task.Run only queues a BeginInvoke, so Abrir_Relatorios itself runs
                            ' on the UI thread, after the callback has returned.
                            Await Task.Run(Sub()
                                               Me.Dispatcher.BeginInvoke(Sub()
                                                                             ' Retorno_Foco is set to B_Imprimir before
                                                                             ' Abrir_Relatorios is called.
                                                                             Relatorio.Retorno_Foco = B_Imprimir
                                                                             Controlador.Abrir_Relatorios()
                                                                         End Sub)
                                           End Sub)
                        End Sub, Nothing, True, Nothing)

        Else

            ' When the dialog closes, focus moves to the next element in tab order.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing,
                           Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)

        End If

    End Sub

#End Region

End Class
