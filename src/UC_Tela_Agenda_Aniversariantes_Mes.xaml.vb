' Panel listing the agenda contacts whose birthday falls in a chosen month, with the month list
' defaulting to the current month. Each month change reloads the grid from
' Classe_Agenda.Aniversariantes_Mes. The panel reports back through two events, each raised inside
' a lambda handed to Ocultar_Tela: Fechou_Tela on Voltar or Escape, and Selecionou_Item with the
' contact's Ordem on a cell double-click.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Contexto

Public Class UC_Tela_Agenda_Aniversariantes_Mes

    ' *********************************************
    '   Variaveis
    ' *********************************************
    Public Event Fechou_Tela()
    ''' <summary>
    ''' Carries the Ordem of the contact that was double-clicked in the grid.
    ''' </summary>
    Public Event Selecionou_Item(Ordem As Integer)


    ' *********************************************
    '   Eventos de Construção do controle visual
    ' *********************************************
    Public Sub New()

        ' Chamada necessária pelo designer.
        InitializeComponent()

        ' The months to choose from, the current one chosen (its contacts listed by Mes_SelectionChanged).
        Mes.ItemsSource = Globalization.CultureInfo.GetCultureInfo("pt-BR").DateTimeFormat.MonthNames.Take(12).ToList()
        ' The list is 0-based but Date months are 1-based, so in July (Month 7) index 6 is
        ' selected; setting it raises SelectionChanged and fills the grid at construction.
        ' MonthNames holds a thirteenth entry for 13-month calendars, hence Take(12).
        Mes.SelectedIndex = Date.Today.Month - 1

    End Sub

    ''' <summary>Lists the agenda's contacts born in the month chosen.</summary>
    Private Sub Mes_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Mes.SelectionChanged
        ' A cleared selection gives index -1, which would otherwise request month 0.
        If Mes.SelectedIndex < 0 Then Exit Sub
        ' Index 2 (March) becomes month 3; a new Classe_Agenda is created on every change.
        DataGrid_Aniversariantes.ItemsSource = New S9_Classes.Classe_Agenda().Aniversariantes_Mes(Mes.SelectedIndex + 1)
    End Sub

    Private Sub UC_Tela_Agenda_Aniversariantes_Mes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value across Loaded events of this instance, so focus moves to
        ' Mes only the first time the panel loads.
        Static Jah_foi As Boolean
        If Jah_foi Then Exit Sub
        Jah_foi = True

        ' Coloca o cursor no campo do Mes
        Mes.Focus()

    End Sub

    Private Sub UC_Tela_Agenda_Aniversariantes_Mes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Processa botões
        e.Handled = True
        ' Handled is set up front and cleared in Case Else, so only Escape is consumed and other
        ' keys keep routing.
        Select Case e.Key

            ' ESC - Cancela
            Case Key.Escape
                B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Takes no parameters, which VB allows for a Handles clause, so the KeyDown handler can call
    ''' it directly.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Fecha a tela
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me,
                                                 300,
                                                 0,
                                                 True,
                                                 Sub() RaiseEvent Fechou_Tela(),
                                                 False,
                                                 Nothing)

    End Sub

    Private Sub DataGrid_Aniversariantes_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles DataGrid_Aniversariantes.MouseDoubleClick

        ' Se não clicou em uma célula, retorno
        If Not S9_Funcoes.Funcoes.Verifica_Se_Clicou_Celula_Grid(e) Then Exit Sub

        ' Controle
        Dim Itemx = CType(DataGrid_Aniversariantes.SelectedItem, View_Agenda_Agenda_Contatos)
        ' Nothing when no row is selected, in which case no event is raised.
        If Itemx Is Nothing Then Exit Sub

        ' Fecha a tela
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me,
                                                 300,
                                                 0,
                                                 True,
                                                 Sub() RaiseEvent Selecionou_Item(Itemx.Ordem),
                                                 False,
                                                 Nothing)

    End Sub

End Class
