' Drives the criteria screen of a product last-purchase report. A Classe_Ultima_Compra_Relatorio
' controller becomes the data context once the screen loads, and each lookup field's magnifier
' click hands its search to the matching detail object on that controller through Selecionar. The
' supplier field is the exception: it builds its own Tela_Busca_Simples and resizes the screen and
' host window to fit it. When that search ends, the screen shrinks back and copies the chosen
' record into Detalhe_Fornecedor. Ctrl+P and Escape give keyboard routes to printing and closing.
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports System.ComponentModel
Imports S9_Recursos
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Input

Public Class Tela_Rel_Ultima_Compra_Produtos

    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Variaveis"
    ''' <summary>
    ''' Shared by every handler: its Detalhe_* objects receive the chosen filter values, and
    ''' Pesquisa1 to Pesquisa3 supply the captions used in the titles of the three configurable
    ''' search fields.
    ''' </summary>
    Public WithEvents Controlador As Classe_Ultima_Compra_Relatorio = New Classe_Ultima_Compra_Relatorio

    ''' <summary>
    ''' Reassigned on each supplier magnifier click; being WithEvents, the Terminou_Pesquisa handler
    ''' moves to whichever instance is currently stored here.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private Tempo As Decimal = 100
#End Region

#Region "Construtores"
    Public Sub New()

        ' Chamada requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub
#End Region

#Region "Formulário"
    ''' <summary>
    ''' Filial gets keyboard focus first, then the controller is set as DataContext so the fields'
    ''' bindings resolve against it.
    ''' </summary>
    Private Sub Tela_Rel_Ultima_Compra_Produtos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Text_Filial.Focus()

        Me.DataContext = Controlador

    End Sub

    ''' <summary>
    ''' The fourth argument names the field that follows this one in the lookup sequence. Filial is
    ''' followed by fornecedor, and the other handlers continue fabricante, classe, subclasse,
    ''' grupo, família, Pesquisa1, Pesquisa2, Pesquisa3, ending at btnImprimir. The field's current
    ''' text is passed as the starting search text.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Fornecedor, , Text_Filial.Text)
    End Sub


    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa
        ' Unlike the filial call, this and the following lookups also pass their own field as the
        ' last argument.
        Controlador.Detalhe_Fabricante.Selecionar(Tela_Raiz, Tela_Em_Si, "Fabricantes - Busca", Text_Classe, , Text_Fabricante.Text, , , , , , , , Text_Fabricante)

    End Sub
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        Controlador.Detalhe_Classe.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes - Busca", Text_Subclasse, , Text_Classe.Text, , , , , , , , Text_Classe)

    End Sub

    Private Sub Text_Subclasse_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Subclasse.Clicou_Lupa
        Controlador.Detalhe_SubClasse.Selecionar(Tela_Raiz, Tela_Em_Si, "Subclasses - Busca", Text_Grupo, , Text_Subclasse.Text, , , , , , , , Text_Subclasse)

    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        Controlador.Detalhe_Grupo.Selecionar(Tela_Raiz, Tela_Em_Si, "Grupos - Busca", Text_Familia, , Text_Grupo.Text, , , , , , , , Text_Grupo)

    End Sub


    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_Em_Si, "Famílias - Busca", Text_Pesquisa1, , Text_Familia.Text, , , , , , , , Text_Familia)

    End Sub


    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' The title is built from the controller's caption, so a Pesquisa1 of "Cor" gives "Cor -
        ' Busca".
        Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa1 + " - Busca", Text_Pesquisa2, , Text_Pesquisa1.Text, , , , , , , , Text_Pesquisa1)

    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa2 + " - Busca", Text_Pesquisa3, , Text_Pesquisa2.Text, , , , , , , , Text_Pesquisa2)

    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa3 + " - Busca", btnImprimir, , Text_Pesquisa3.Text, , , , , , , , Text_Pesquisa3)

    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa


        ' A fresh search screen is built on every click; the string array lists the three layouts
        ' the user can switch between.
        Me._Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                                                   {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                                   "Estilo_Expander_Busca_Movimento",
                                                                                                                                   "Estilo_Borda_Externa_Movimento",
                                                                                                                                   "Nome", New CustomerSupplierSearchFilterView, , , False, False,
                                                                                                                                   Nothing, , , , True, , , S9_Ambiente.Ambiente.Versao_Shop.S9_Shop,
                                                                                                                                   New Classe_Cli_For(False, False))

        Dim Config As Classe_Configuracoes_Filtros_Cli_For

        ' Subscribed on each new instance so photo searching follows later layout switches.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, AddressOf Pesquisa_Fornecedor_Alterou_Template

        ' Photos are searched only for the complete layout, so a starting layout of
        ' "Busca_Media_CliFor" gives False.
        Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Me._Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        Config = Me._Pesquisa_Fornecedor.Controlador.Controlador_Filtro

        Config.Limpar_Propriedades()
        Config.Tipo_Cliente = False
        Config.Tipo_Comissionado = False
        Config.Tipo_Outros = False
        Config.Tipo_Revendedor = False

        Config.Tipo_Fornecedor = True

        Config.Tipo_Funcionario = False

        Config.Todos_Ativo_Inativo = False
        Config.Ativo = True

        Config.Registros_Pagina = 3

        ' Captured in locals because the lambdas below run later, from the animation callbacks.
        Dim JanelaResponsavel As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        ' The height callback sizes the host window's width, and the width callback sizes its
        ' height. The window is resized only when it is a JaltaRioJanela_Host.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Me._Pesquisa_Fornecedor.Altura_Minima), , 100, ,
                                                  Sub()
                                                      Tela.Height = Me._Pesquisa_Fornecedor.Altura_Minima
                                                      If TypeOf JanelaResponsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                                          JanelaResponsavel.Width = Me._Pesquisa_Fornecedor.Largura_Minima
                                                      End If
                                                  End Sub, False)
        ' The selection is opened at opacity 0 inside the width animation's callback and then
        ' faded in by Exibir, so it is shown together with the screen's final width.
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Me._Pesquisa_Fornecedor.Largura_Minima), , 100, ,
                                                   Sub()
                                                       Me._Pesquisa_Fornecedor.Opacity = 0
                                                       Me._Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Chk_Inativos, Text_Fornecedor.Text, New Thickness(30, 25, 30, 25), Text_Fornecedor, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                       JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Me._Pesquisa_Fornecedor, 100, 0, Nothing, True)
                                                       Tela.Width = Me._Pesquisa_Fornecedor.Largura_Minima
                                                       If TypeOf JanelaResponsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                                           JanelaResponsavel.Height = Me._Pesquisa_Fornecedor.Altura_Minima
                                                       End If
                                                   End Sub, False)


    End Sub

    ''' <summary>
    ''' Keeps Pesquisar_Fotos in step with the layout the user switches to, using the same rule as
    ''' the initial setting.
    ''' </summary>
    Private Sub Pesquisa_Fornecedor_Alterou_Template(send As Object, Nome_Template As String)

        Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

    End Sub

    ''' <summary>
    ''' The shrink back to Tela_Raiz's minimum size runs first, so it happens on cancel, on no
    ''' selection and on a real selection alike.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        Dim Janela As Window = Me.Janela_Responsavel
        Dim Tela As FrameworkElement = Me


        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Tela_Raiz.MinHeight), , 100, , Sub() Tela.Height = Tela_Raiz.MinHeight, True)
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Tela_Raiz.MinWidth), , 100, , Sub() Tela.Width = Tela_Raiz.MinWidth, True)

        ' Only a non-null, non-cancelled selection changes Detalhe_Fornecedor; in every other case
        ' the previously chosen supplier stays.
        If Entidade_Selecionada IsNot Nothing Then

            If Cancelado Then

                Exit Sub

            End If


            ' DirectCast requires the selected entity to really be a Cli_For, otherwise an
            ' InvalidCastException is thrown. Codigo becomes the key, Nome the displayed detail
            ' and Ordem the value to save.
            Controlador.Detalhe_Fornecedor.Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
            Controlador.Detalhe_Fornecedor.Valor_Detalhe = DirectCast(Entidade_Selecionada, Cli_For).Nome
            Controlador.Detalhe_Fornecedor.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem

        End If
    End Sub


    Private Sub Tela_Rel_Ultima_Compra_Produtos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' A bit test, so extra modifiers still count: with Ctrl+Shift held, Modifiers is 6, 6 And
        ' 2 is 2, and the result is True.
        Dim Control = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)


        Select Case e.Key

            Case Key.P


                If Control Then

                    ' Printing from the keyboard is allowed only while the button itself is
                    ' enabled; e.Handled is left as it arrived in this branch.
                    If btnImprimir.IsEnabled Then

                        btnImprimir_Click()

                    End If

                Else

                    e.Handled = False

                End If


            Case Key.Escape


                ' Escape closes the screen only while the control buttons are enabled; otherwise
                ' the key does nothing here.
                If Botoes_Controle_Tela.IsEnabled Then

                    Botoes_Controle_Tela.Fechar()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub
#End Region

#Region "Botões"
    ''' <summary>
    ''' Marking the tunnelling preview event handled stops double clicks on the control buttons from
    ''' raising the bubbling MouseDoubleClick for ordinary handlers.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        e.Handled = True

    End Sub


    ''' <summary>
    ''' The parameterless signature is accepted for Click through relaxed delegate conversion, which
    ''' also lets the KeyDown handler call it directly. Both routes reach Botao_Imprimir with the
    ''' button and Nothing.
    ''' </summary>
    Private Async Sub btnImprimir_Click() Handles btnImprimir.Click
        Botao_Imprimir(btnImprimir, Nothing)
    End Sub

#End Region


End Class
