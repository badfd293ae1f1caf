Imports System.Windows
Imports System.Windows.Controls.Primitives

Public Class Tela_Agenda_Busca_Contatos

    ''' <summary>
    ''' Registered on the whole control, so SelectionChanged bubbling from any nested selector
    ''' arrives here and the checks below filter it.
    ''' </summary>
    Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.AddHandler(Selector.SelectionChangedEvent, New RoutedEventHandler(AddressOf Mostra_Contatos))

    End Sub

    '------------------------------------------------------------------------------------------------------
    ' Ir para a tela de contatos para exibir os registros da pesquisa que foi clicado
    '------------------------------------------------------------------------------------------------------
    Private Sub Mostra_Contatos(d As System.Windows.DependencyObject, e As System.Windows.Controls.SelectionChangedEventArgs)


        ' Tratar eventos de outros controles
        ' ------------------------------------------------
        If Not TypeOf e.OriginalSource Is System.Windows.Controls.ListBox Then Return


        ' Recuperar as variáveis necessárias
        ' ------------------------------------------------
        Dim LB = DirectCast(e.OriginalSource, System.Windows.Controls.ListBox)

        ' Only the search result list opens contacts; selections in other list boxes pass through
        ' untouched.
        If LB.Name <> "ListBox_Busca" Then Return

        If e.AddedItems.Count = 0 Then Return

        If Me.DataContext Is Nothing Then Return


        ' DirectCast throws unless DataContext is a Classe_Agenda.
        Dim C = DirectCast(Me.DataContext, S9_Classes.Classe_Agenda)
        ' Only the first newly selected item is used.
        Dim AD = DirectCast(e.AddedItems(0), S9_Classe_Dados.Agenda_Detalhes)

        C.Controlador_Contatos.Pesquisar(AD.Ordem)


    End Sub

End Class
