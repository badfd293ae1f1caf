' Shows the list of invalid-EAN items that the controller loads, reloads it on demand, and opens a
' product editor inside this same screen when a row is double-clicked. The controller is the
' DataContext, and every reload goes through Pesquisar, on construction, on refresh and after the
' editor closes. Opening runs in a fixed order: the editor is built and styled, its Loaded,
' Editar_Terminou and Fechou_Tela handlers are attached, the host is animated to the editor's
' size, and only then is the editor displayed. Aumenta_Tela is a second resize path that keeps the
' pre-growth size in the two size fields and restores it when the editor closes.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.ComponentModel
Imports S9_Funcoes.Funcoes
Imports System.Windows.Threading
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes.Seguranca.Classe_Segurancas

Public Class ValidateEanScreen
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' The controller that bindings read from. It is created before InitializeComponent so it
    ''' already exists while the XAML is being built.
    ''' </summary>
    Public WithEvents Controlador As Classe_Validar_EAN


    Dim _Espera_Circular As Espera_Circular

    ''' <summary>
    ''' Screen height saved by Aumenta_Tela just before it enlarges the screen, and restored when
    ''' the editor closes. Each growth overwrites it, so only the latest size is kept.
    ''' </summary>
    Private _Altura_Tela_Anterior As Double
    Private _Largura_Tela_Anterior As Double
    Sub New()

        ' Essa chamada é solicitada pelo designer.
        Controlador = New Classe_Validar_EAN
        InitializeComponent()

        ' Bindings resolve against the controller, and the Pesquisar call below fills the list as
        ' soon as the screen is created.
        Me.DataContext = Controlador

        Controlador.Pesquisar()


    End Sub

    Private Sub B_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar.Click

        ' A new wait overlay is made for each click. Pesquisar runs synchronously between showing
        ' and hiding it, each with a 300 ms animation.
        Dim Espera As New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_em_Si, True, 300)
        Controlador.Pesquisar()
        ' Focus moves forward only after the overlay is hidden, so the overlay does not keep
        ' focus.
        Modulo_Animacoes.Ocultar_Tela(Espera, 300, , , Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
        Espera = Nothing

    End Sub
    Private Sub Tela_Validar_EAN_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Only Escape is handled. It closes the screen with Fechar(False), and every other key
        ' passes through.
        Select Case e.Key
            Case Key.Escape

                Fechar(False)

        End Select
    End Sub

    Private Sub Tela_Validar_EAN_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Focus is placed inside the screen on load so that its KeyDown handler receives keys such
        ' as Escape.
        B_Atualizar.Focus()

    End Sub

    ''' <summary>
    ''' Builds the product editor for the clicked item and embeds it over this screen. Any exception
    ''' during setup is shown in a dialog, and the editor is then not displayed.
    ''' </summary>
    Private Sub Prepara_Chamar_Tela_Prod_Serv(Item As Validar_EAN_Invalido)

        Try

            Dim Tela_ProdServ As New Tela_ProdServ

            ' The maximum matches the minimum set further down, so the editor is sized at 908 by
            ' 532.
            Tela_ProdServ.MaxHeight = 532
            Tela_ProdServ.MaxWidth = 908

            ' The styles come from a dictionary in another assembly. If a key is missing,
            ' DirectCast throws, and the Catch block reports it.
            Dim Estilo_RD = New ResourceDictionary()
            Estilo_RD.Source = New Uri("/S9_Recursos;component/Bordas_Shapes.xaml", UriKind.Relative)
            Dim Estilo_Borda_Externa_Cad As Style = DirectCast(Estilo_RD("Estilo_Borda_Externa_Configuracoes"), Style)
            Dim Estilo_Faixa_Separa As Style = DirectCast(Estilo_RD("Estilo_Faixa_Separa_Cabecalho_Configuracoes"), Style)

            Tela_ProdServ.BordaExterna_Cadastro.Style = Estilo_Borda_Externa_Cad
            Tela_ProdServ.Faixa_Separa.Style = Estilo_Faixa_Separa

            AddHandler Tela_ProdServ.Editar_Terminou,
                Sub()
                    ' The additional-data view is selected only when the slider menu is attached
                    ' to a host, passing the Cod_Fornec6 value of the editor's additional-data
                    ' control.
                    If Tela_ProdServ.Slider_Menu.Host IsNot Nothing Then

                        Tela_ProdServ.Slider_Menu.Seleciona_UserControl(Of ProdServAdicionaisView)(Nothing, Tela_ProdServ.UC_Adicionais.Cod_Fornec6)

                    End If
                End Sub
            AddHandler Tela_ProdServ.Fechou_Tela,
                Sub()

                    ' On close, the editor is hidden, the host shrinks back to the list's minimum
                    ' size, and the list is reloaded.
                    Modulo_Animacoes.Ocultar_Tela(Tela_ProdServ, 300)

                    Dim Janela_Responsavel = Me.Janela_Responsavel
                    Dim Host_Redimensionavel As FrameworkElement = Tela_Raiz

                    ' Inside a JaltaRioJanela_Host the whole window is resized instead of
                    ' Tela_Raiz. Its minimums are set back to the list's, or the window could not
                    ' shrink below the editor size.
                    If TypeOf Janela_Responsavel Is JaltaRioJanela_Host Then
                        Host_Redimensionavel = Janela_Responsavel

                        Host_Redimensionavel.MinHeight = Me.Tela_Raiz.MinHeight
                        Host_Redimensionavel.MinWidth = Me.Tela_Raiz.MinWidth

                    End If


                    ' Height and width animate in parallel over 200 ms. Each completion callback
                    ' sets the final value directly, so the size stays put once the animation
                    ' ends.
                    Modulo_Animacoes.Animar_Altura(Host_Redimensionavel, Host_Redimensionavel.ActualHeight, Me.Tela_Raiz.MinHeight, , 200, , Sub()

                                                                                                                                             Host_Redimensionavel.Height = Me.Tela_Raiz.MinHeight

                                                                                                                                         End Sub, False)
                    Modulo_Animacoes.Animar_Largura(Host_Redimensionavel, Host_Redimensionavel.ActualWidth, Me.Tela_Raiz.MinWidth, , 200, , Sub()

                                                                                                                                             Host_Redimensionavel.Width = Me.Tela_Raiz.MinWidth

                                                                                                                                             ' Focus returns to the refresh button only when the
                                                                                                                                             ' width animation completes.
                                                                                                                                             Me.B_Atualizar.Focus()
                                                                                                                                         End Sub, False)

                    Controlador.Pesquisar()

                End Sub
            AddHandler Tela_ProdServ.Loaded,
                Sub()

                    ' Editar is called on Loaded so that it runs against an editor whose visual
                    ' tree exists. The customer option menus are hidden before editing starts.
                    Tela_ProdServ.MenuItem_Opcoes_Clientes.Visibility = Visibility.Collapsed
                    Tela_ProdServ.Menu_Opcoes_Clientes.Visibility = Visibility.Collapsed
                    Tela_ProdServ.Editar(Item.Ordem, False, Item.Codigo, True)

                End Sub

            ' Inicia_Animacao reads and raises these minimums, so they must be set before it is
            ' called.
            Tela_ProdServ.MinHeight = 532
            Tela_ProdServ.MinWidth = 908

            Inicia_Animacao(Tela_ProdServ)

            ' A new controller with a fresh line is given to the editor before it is shown. Editar
            ' then loads the item by its Ordem and Codigo.
            Tela_ProdServ.Controlador_Produtos = New Classe_ProdServ
            Tela_ProdServ.Controlador_Produtos.Nova_Linha(False)

            ' The editor is shown inside Tela_Raiz without its search screen and with a 10-pixel
            ' margin.
            Tela_ProdServ.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_em_Si, Visibility.Collapsed, False, , New Thickness(10, 10, 10, 10), , Menu_Pai)

        Catch ex As Exception

            Dialogo.Exibir(Tela_em_Si, Tela_Raiz, "Atenção", ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Grows the host to fit the editor: first the width, then the height, starting in the width
    ''' animation's completion callback. The host is the whole window under a JaltaRioJanela_Host
    ''' and Tela_Raiz otherwise.
    ''' </summary>
    Private Sub Inicia_Animacao(Tela As Tela_ProdServ)

        Dim Janela_Responsavel = Me.Janela_Responsavel
        Dim Host_Redimensionavel As FrameworkElement = Tela_Raiz

        ' The extra 20 covers the 10-pixel padding on each side, set below. For example, 908 by
        ' 532 becomes a target of 928 by 552.
        Tela.MinHeight += 20
        Tela.MinWidth += 20

        If TypeOf Janela_Responsavel Is JaltaRioJanela_Host Then
            Host_Redimensionavel = Janela_Responsavel
        End If

        Modulo_Animacoes.Animar_Largura(Host_Redimensionavel, Host_Redimensionavel.ActualWidth, Tela.MinWidth, , 200, , Sub()
                                                                                                                           Tela.Opacity = 0


                                                                                                                           Tela.Padding = New Thickness(10, 10, 10, 10)

                                                                                                                           ' Clearing the running animations lets the base
                                                                                                                           ' values take effect and lets the later direct
                                                                                                                           ' Height and Width assignments stick.
                                                                                                                           Host_Redimensionavel.BeginAnimation(FrameworkElement.HeightProperty, Nothing)
                                                                                                                           Host_Redimensionavel.BeginAnimation(FrameworkElement.WidthProperty, Nothing)

                                                                                                                           Modulo_Animacoes.Animar_Altura(Host_Redimensionavel, Host_Redimensionavel.ActualHeight, Tela.MinHeight, , 200, , Sub()

                                                                                                                                                                                                                                               Host_Redimensionavel.BeginAnimation(FrameworkElement.HeightProperty, Nothing)
                                                                                                                                                                                                                                               Host_Redimensionavel.BeginAnimation(FrameworkElement.WidthProperty, Nothing)
                                                                                                                                                                                                                                               Host_Redimensionavel.Height = Tela.MinHeight
                                                                                                                                                                                                                                               Host_Redimensionavel.Width = Tela.MinWidth
                                                                                                                                                                                                                                               ' Once the size is pinned, the additional-data view
                                                                                                                                                                                                                                               ' is selected with no extra argument.
                                                                                                                                                                                                                                               Tela.Slider_Menu.Seleciona_UserControl(Of ProdServAdicionaisView)(Nothing, Nothing)
                                                                                                                                                                                                                                           End Sub, False)
                                                                                                                       End Sub, False)


    End Sub

    ''' <summary>
    ''' Resizes a given docked screen around an editor. It returns at once if the screen is Nothing.
    ''' </summary>
    Private Sub Aumenta_Tela(Tela As JaltaRioTela_Acoplavel, Tela_Prod_Serv As Tela_ProdServ, Item As Validar_EAN_Invalido)

        If Tela Is Nothing Then Exit Sub

        Dim Janela_Responsavel = Tela.Janela_Responsavel

        AddHandler Tela_Prod_Serv.Loaded,
            Sub()

                ' Unlike the main path, Editar here is called without the fourth argument.
                Tela_Prod_Serv.Editar(Item.Ordem, False, Item.Codigo)

            End Sub

        AddHandler Tela_Prod_Serv.Editar_Terminou,
            Sub()

                ' The screen grows only if the editor's outer size, meaning its actual size plus
                ' both margins, reaches the screen's size in either direction. For example, 532
                ' high plus margins of 10 and 10 gives 552, which against a screen 500 high makes
                ' the screen grow to 552.
                If Tela_Prod_Serv.ActualHeight + Tela_Prod_Serv.Margin.Top + Tela_Prod_Serv.Margin.Bottom >= Tela.ActualHeight OrElse Tela_Prod_Serv.ActualWidth + Tela_Prod_Serv.Margin.Right + Tela_Prod_Serv.Margin.Left >= Tela.ActualWidth Then

                    ' The size is saved only when growth happens, right before the animation
                    ' changes it.
                    _Altura_Tela_Anterior = Tela.ActualHeight
                    _Largura_Tela_Anterior = Tela.ActualWidth

                    Tela.Padding = New Thickness(10, 10, 10, 10)
                    Modulo_Animacoes.Animar_Altura(Tela, Tela.ActualHeight, Tela_Prod_Serv.ActualHeight + Tela_Prod_Serv.Margin.Top + Tela_Prod_Serv.Margin.Bottom, , 100, , , True)
                    Modulo_Animacoes.Animar_Largura(Tela, Tela.ActualWidth, Tela_Prod_Serv.ActualWidth + Tela_Prod_Serv.Margin.Right + Tela_Prod_Serv.Margin.Left, , 100, , , True)
                End If

            End Sub

        AddHandler Tela_Prod_Serv.Fechou_Tela,
            Sub()

                Modulo_Animacoes.Ocultar_Tela(Tela_Prod_Serv, 300)

                ' Shrinks back over 100 ms to the size saved in the two fields.
                Modulo_Animacoes.Animar_Altura(Tela, Tela.ActualHeight, _Altura_Tela_Anterior, , 100, , , True)
                Modulo_Animacoes.Animar_Largura(Tela, Tela.ActualWidth, _Largura_Tela_Anterior, , 100, , , True)

            End Sub

    End Sub

    Private Sub DataGrid_EAN_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles DataGrid_EAN.MouseDoubleClick

        ' The edit permission for "Prod_Serv" is checked for the current user before anything
        ' else. When it is denied, nothing opens.
        If Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Prod_Serv", Tipo_Funcao.Editar, Me.B_Atualizar) = False Then Exit Sub

        If DataGrid_EAN.SelectedItem IsNot Nothing Then

            ' Double-clicks are ignored unless the helper reports that the click landed on a cell.
            If Verifica_Se_Clicou_Celula_Grid(e) = False Then Exit Sub

            ' CType throws if the selected row is not a Validar_EAN_Invalido.
            Dim Item = CType(DataGrid_EAN.SelectedItem, Validar_EAN_Invalido)

            Prepara_Chamar_Tela_Prod_Serv(Item)


        End If

    End Sub

End Class
