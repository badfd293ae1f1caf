' Provides a product and service filter panel whose data and lookups come from a generic
' controller that is passed in and also set as the DataContext. The constructor stores the
' containers and the focus-return control, sets the title and the three optional search labels,
' and collapses any search row that is turned off. Pressing F2 or the save button shows a circular
' wait indicator and asks the controller to filter. When the controller raises Filtrou_Prod_Serv,
' the indicator is hidden and Terminou_Filtro passes the count on. Each lookup button calls the
' matching Detalhe_* selector on the controller, passing the next field in a fixed chain from
' Classe through the Pesquisa fields to the save button.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class UC_ProdServ_Filtro_Selecao(Of Tipo_Controlador As {Class, S9_Classes.IClasse_Base_Filtro_Prod_Serv})
    ''' <summary>
    ''' WithEvents lets Controlador_Filtrou_Prod_Serv attach to Filtrou_Prod_Serv through Handles.
    ''' The event and the Detalhe_* members used by the lookup handlers come from the
    ''' IClasse_Base_Filtro_Prod_Serv constraint on Tipo_Controlador.
    ''' </summary>
    Dim WithEvents _Controlador As Tipo_Controlador

    ''' <summary>
    ''' This holds the wait indicator between B_Gravar_Click, which creates and shows it, and
    ''' Controlador_Filtrou_Prod_Serv, which hides it and sets the field back to Nothing. Outside a
    ''' running filter it is Nothing.
    ''' </summary>
    Dim _Espera_Circular_Filtro As S9_Funcoes.Espera_Circular = Nothing

    ''' <summary>
    ''' The panel raises this with the count that the controller reported in Filtrou_Prod_Serv, so
    ''' owners of the panel get the result without subscribing to the controller.
    ''' </summary>
    Public Event Terminou_Filtro(Qtde As Long)

    ''' <summary>
    ''' The three containers and controls are only stored here. The two grids are later handed to
    ''' every Selecionar call, and Retorno_Foco receives focus back when the panel is closed with
    ''' B_Voltar. Label text is assigned even for search rows that are hidden below.
    ''' </summary>
    Public Sub New(Container_Raiz As Grid, Container_Desabilitar As Grid, Titulo_Tela As String, Controlador As Tipo_Controlador, Usar_Pesquisa1 As Boolean, Usar_Pesquisa2 As Boolean, Usar_Pesquisa3 As Boolean, Label_Pesquisa1 As String, Label_Pesquisa2 As String, Label_Pesquisa3 As String, Retorno_Foco As Control)
        _Controlador = Controlador

        Cab_Nome.Text = Titulo_Tela
        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar
        _Retorno_Foco = Retorno_Foco
        Pesquisa1.Text = Label_Pesquisa1
        Pesquisa2.Text = Label_Pesquisa2
        Pesquisa3.Text = Label_Pesquisa3

        ' A False flag collapses the label, the lookup box and the name box of that row together.
        ' Collapsed takes them out of layout, so the remaining rows close the gap instead of
        ' leaving blank space.
        If Usar_Pesquisa1 = False Then
            Me.Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Me.Pesquisa1_Busca.Visibility = Windows.Visibility.Collapsed
            Me.Pesquisa1_Busca_Nome.Visibility = Windows.Visibility.Collapsed
        End If

        If Usar_Pesquisa2 = False Then
            Me.Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Me.Pesquisa2_Busca.Visibility = Windows.Visibility.Collapsed
            Me.Pesquisa2_Busca_Nome.Visibility = Windows.Visibility.Collapsed
        End If

        If Usar_Pesquisa3 = False Then
            Me.Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Me.Pesquisa3_Busca.Visibility = Windows.Visibility.Collapsed
            Me.Pesquisa3_Busca_Nome.Visibility = Windows.Visibility.Collapsed
        End If

        ' Setting the controller as DataContext makes the XAML bindings of this panel resolve
        ' against the same object that performs the filter and supplies the lookups.
        Me.DataContext = _Controlador
    End Sub


    Public Async Function Iniciar_Processo_Transferir_Dados() As System.Threading.Tasks.Task

    End Function

    Private Sub UC_ProdServ_Impostos_Nat_Rec_Filtro_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set up front and cleared only in Case Else. As a result, F2 and Escape are
        ' always consumed by the panel, even when the matching button is disabled and nothing
        ' runs, while every other key still bubbles up.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' The click handlers take no parameters, which Handles allows through relaxed
                ' delegates, so the keyboard shortcuts can call them directly. The IsEnabled check
                ' keeps a shortcut from doing what a disabled button would block.
                If B_Gravar.IsEnabled = True Then Call B_Gravar_Click()
            Case Key.Escape
                If B_Voltar.IsEnabled = True Then Call B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Controlador_Filtrou_Prod_Serv(Qtde As Long) Handles _Controlador.Filtrou_Prod_Serv
        ' Terminou_Filtro is not raised directly here. It is raised from the callback handed to
        ' Ocultar_Tela along with the wait indicator created in B_Gravar_Click.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Espera_Circular_Filtro, 200, 0, True, Sub()
                                                                                              RaiseEvent Terminou_Filtro(Qtde)
                                                                                          End Sub, False, Nothing)
        ' The field is cleared right after Ocultar_Tela has received the instance as an argument,
        ' so the next save click starts from Nothing and builds a fresh indicator.
        Me._Espera_Circular_Filtro = Nothing
    End Sub

    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        ' A new indicator is created on each click and kept in the field so the Filtrou_Prod_Serv
        ' handler can hide this same instance. It is shown over Tela_Raiz_Nat_Rec and
        ' Tela_Em_Si_Nat_Rec.
        Me._Espera_Circular_Filtro = New S9_Funcoes.Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Espera_Circular_Filtro, Me.Tela_Raiz_Nat_Rec, Me.Tela_Em_Si_Nat_Rec, True, 300, 0, True, Nothing, Nothing, False, Nothing)

        ' The indicator is stored and shown before the filter is requested. This way, when the
        ' controller raises Filtrou_Prod_Serv, the handler finds the instance it needs in
        ' _Espera_Circular_Filtro.
        Me._Controlador.Filtra_Ordem_Prod_Serv()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Closing hides the panel itself rather than a child element. The callback then moves
        ' focus from _Retorno_Foco to the element that follows it, not onto _Retorno_Foco itself.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Sub() Me._Retorno_Foco.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)
    End Sub

    ''' <summary>
    ''' Every lookup handler follows the same pattern: it calls Selecionar on the controller's
    ''' matching Detalhe_* object with the same two containers, a title, the next field in the
    ''' chain, the current text of the box, a Thickness of 200, 70, 200, 70 (left, top, right,
    ''' bottom in WPF), and the box that was clicked. All the other arguments are fixed. Here the
    ''' next field is SubClasse_Busca.
    ''' </summary>
    Private Sub Classe_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Classe_Busca.Clicou_Lupa
        Me._Controlador.Detalhe_Classe.Selecionar(_Container_Raiz,
                                                  _Container_Desabilitar,
                                                  "Classes - Busca",
                                                  Me.SubClasse_Busca,
                                                  Nothing,
                                                  Me.Classe_Busca.Text,
                                                  Nothing,
                                                  Nothing,
                                                  Nothing,
                                                  "",
                                                  Nothing,
                                                  Nothing,
                                                  New Thickness(200, 70, 200, 70),
                                                  Me.Classe_Busca,
                                                  False,
                                                  False,
                                                  Nothing,
                                                  Nothing,
                                                  0,
                                                  True,
                                                  True,
                                                  True,
                                                  "")
    End Sub

    ''' <summary>
    ''' Subclass lookup comes second in the chain. It passes Grupo_Busca as the next field and its
    ''' own current text as the search value.
    ''' </summary>
    Private Sub SubClasse_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles SubClasse_Busca.Clicou_Lupa
        Me._Controlador.Detalhe_SubClasse.Selecionar(_Container_Raiz,
                                                     _Container_Desabilitar,
                                                     "Subclasses - Busca",
                                                     Me.Grupo_Busca,
                                                     Nothing,
                                                     Me.SubClasse_Busca.Text,
                                                     Nothing,
                                                     Nothing,
                                                     Nothing,
                                                     "",
                                                     Nothing,
                                                     Nothing,
                                                     New Thickness(200, 70, 200, 70),
                                                     Me.SubClasse_Busca,
                                                     False,
                                                     False,
                                                     Nothing,
                                                     Nothing,
                                                     0,
                                                     True,
                                                     True,
                                                     True,
                                                     "")
    End Sub

    ''' <summary>
    ''' Group lookup passes Familias_Busca as the next field. Apart from the title, the
    ''' Detalhe_Grupo target and the two boxes, the arguments match the class lookup exactly.
    ''' </summary>
    Private Sub Grupo_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Grupo_Busca.Clicou_Lupa
        Me._Controlador.Detalhe_Grupo.Selecionar(_Container_Raiz,
                                                 _Container_Desabilitar,
                                                 "Grupos - Busca",
                                                 Me.Familias_Busca,
                                                 Nothing,
                                                 Me.Grupo_Busca.Text,
                                                 Nothing,
                                                 Nothing,
                                                 Nothing,
                                                 "",
                                                 Nothing,
                                                 Nothing,
                                                 New Thickness(200, 70, 200, 70),
                                                 Me.Grupo_Busca,
                                                 False,
                                                 False,
                                                 Nothing,
                                                 Nothing,
                                                 0,
                                                 True,
                                                 True,
                                                 True,
                                                 "")
    End Sub

    ''' <summary>
    ''' Family lookup passes Fabricante_Busca as the next field. The title here is written with an
    ''' accent, unlike the others.
    ''' </summary>
    Private Sub Familias_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Familias_Busca.Clicou_Lupa
        Me._Controlador.Detalhe_Familia.Selecionar(_Container_Raiz,
                                                   _Container_Desabilitar,
                                                   "Famílias - Busca",
                                                   Me.Fabricante_Busca,
                                                   Nothing,
                                                   Me.Familias_Busca.Text,
                                                   Nothing,
                                                   Nothing,
                                                   Nothing,
                                                   "",
                                                   Nothing,
                                                   Nothing,
                                                   New Thickness(200, 70, 200, 70),
                                                   Me.Familias_Busca,
                                                   False,
                                                   False,
                                                   Nothing,
                                                   Nothing,
                                                   0,
                                                   True,
                                                   True,
                                                   True,
                                                   "")
    End Sub

    ''' <summary>
    ''' Manufacturer lookup passes Pesquisa1_Busca as the next field. That control is passed whether
    ''' or not the first optional search row was collapsed in the constructor.
    ''' </summary>
    Private Sub Fabricante_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fabricante_Busca.Clicou_Lupa
        Me._Controlador.Detalhe_Fabricante.Selecionar(_Container_Raiz,
                                                      _Container_Desabilitar,
                                                      "Fabricantes - Busca",
                                                      Me.Pesquisa1_Busca,
                                                      Nothing,
                                                      Me.Fabricante_Busca.Text,
                                                      Nothing,
                                                      Nothing,
                                                      Nothing,
                                                      "",
                                                      Nothing,
                                                      Nothing,
                                                      New Thickness(200, 70, 200, 70),
                                                      Me.Fabricante_Busca,
                                                      False,
                                                      False,
                                                      Nothing,
                                                      Nothing,
                                                      0,
                                                      True,
                                                      True,
                                                      True,
                                                      "")
    End Sub

    ''' <summary>
    ''' The title is built from the caption of the optional row, so a label of "Cor" gives the title
    ''' "Cor - Busca". Pesquisa2_Busca follows next in the chain.
    ''' </summary>
    Private Sub Pesquisa1_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pesquisa1_Busca.Clicou_Lupa
        Me._Controlador.Detalhe_Pesquisa1.Selecionar(_Container_Raiz,
                                                     _Container_Desabilitar,
                                                     Me.Pesquisa1.Text & " - Busca",
                                                     Me.Pesquisa2_Busca,
                                                     Nothing,
                                                     Me.Pesquisa1_Busca.Text,
                                                     Nothing,
                                                     Nothing,
                                                     Nothing,
                                                     "",
                                                     Nothing,
                                                     Nothing,
                                                     New Thickness(200, 70, 200, 70),
                                                     Me.Pesquisa1_Busca,
                                                     False,
                                                     False,
                                                     Nothing,
                                                     Nothing,
                                                     0,
                                                     True,
                                                     True,
                                                     True,
                                                     "")
    End Sub

    ''' <summary>
    ''' The second optional search takes its title from Pesquisa2.Text in the same way and passes
    ''' Pesquisa3_Busca as the next field.
    ''' </summary>
    Private Sub Pesquisa2_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pesquisa2_Busca.Clicou_Lupa
        Me._Controlador.Detalhe_Pesquisa2.Selecionar(_Container_Raiz,
                                                     _Container_Desabilitar,
                                                     Me.Pesquisa2.Text & " - Busca",
                                                     Me.Pesquisa3_Busca,
                                                     Nothing,
                                                     Me.Pesquisa2_Busca.Text,
                                                     Nothing,
                                                     Nothing,
                                                     Nothing,
                                                     "",
                                                     Nothing,
                                                     Nothing,
                                                     New Thickness(200, 70, 200, 70),
                                                     Me.Pesquisa2_Busca,
                                                     False,
                                                     False,
                                                     Nothing,
                                                     Nothing,
                                                     0,
                                                     True,
                                                     True,
                                                     True,
                                                     "")
    End Sub

    ''' <summary>
    ''' The chain ends here: the last optional search passes the save button B_Gravar as the next
    ''' field, not another lookup box.
    ''' </summary>
    Private Sub Pesquisa3_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pesquisa3_Busca.Clicou_Lupa
        Me._Controlador.Detalhe_Pesquisa3.Selecionar(_Container_Raiz,
                                                     _Container_Desabilitar,
                                                     Me.Pesquisa3.Text & " - Busca",
                                                     Me.B_Gravar,
                                                     Nothing,
                                                     Me.Pesquisa3_Busca.Text,
                                                     Nothing,
                                                     Nothing,
                                                     Nothing,
                                                     "",
                                                     Nothing,
                                                     Nothing,
                                                     New Thickness(200, 70, 200, 70),
                                                     Me.Pesquisa3_Busca,
                                                     False,
                                                     False,
                                                     Nothing,
                                                     Nothing,
                                                     0,
                                                     True,
                                                     True,
                                                     True,
                                                     "")
    End Sub
End Class
