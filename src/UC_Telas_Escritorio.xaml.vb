' Hosts the office tabs and passes refresh requests to one of five child controls. Configurar
' fetches each child from Slider_Menu, hands it this host as its parent, and disables each tab
' whose matching employee setting is False. Atualizar_Grid maps a tab index to its child and
' passes along the employee settings. A tab selection change refreshes the chosen child only while
' the parent's own slider is on index 3. Configurar must run before any refresh, or the child
' fields are still Nothing.
Imports System.Windows.Controls
Imports S9_Classes

Public Class UC_Telas_Escritorio
    Private _Tela_Pai As CountSearchScreen
    Private _UC_A_Fazer_Hoje As UC_A_Fazer_Hoje
    Private _UC_Aniversariantes As UC_Aniversariantes
    Private _UC_Compromissos As UC_Compromissos
    Private _UC_Documentos_Vencidos As UC_Documentos_Vencidos
    Private _UC_Mensagens_Nao_Lidas As UC_Mensagens_Nao_Lidas

    Public ReadOnly Property Tela_Pai As CountSearchScreen
        Get
            Return _Tela_Pai
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Configurar(Tela_Pai As CountSearchScreen)
        _Tela_Pai = Tela_Pai
        ' Each child gets this host through Configurar right after it is fetched, so a child can
        ' reach the shared controller through Tela_Pai.
        _UC_A_Fazer_Hoje = Slider_Menu.Retorna_UserControl(Of UC_A_Fazer_Hoje)
        _UC_A_Fazer_Hoje.Configurar(Me)
        _UC_Aniversariantes = Slider_Menu.Retorna_UserControl(Of UC_Aniversariantes)
        _UC_Aniversariantes.Configurar(Me)
        _UC_Compromissos = Slider_Menu.Retorna_UserControl(Of UC_Compromissos)
        _UC_Compromissos.Configurar(Me)
        _UC_Documentos_Vencidos = Slider_Menu.Retorna_UserControl(Of UC_Documentos_Vencidos)
        _UC_Documentos_Vencidos.Configurar(Me)
        _UC_Mensagens_Nao_Lidas = Slider_Menu.Retorna_UserControl(Of UC_Mensagens_Nao_Lidas)
        _UC_Mensagens_Nao_Lidas.Configurar(Me)

        ' A disabled tab's child is still configured above; only the tab stops taking user
        ' selection.
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.VER_A_FAZER = False Then
            Aba_Fazer_Hoje.IsEnabled = False
        End If
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.VER_ANIVERSARIANTES_DIA = False Then
            Aba_Aniversariante.IsEnabled = False
        End If
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.VER_COMPROMISSOS_DIA = False Then
            Aba_Compromissos.IsEnabled = False
        End If
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.VER_DOCUMENTOS_VENCIDOS = False Then
            Aba_Documentos_Vencidos.IsEnabled = False
        End If
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.VER_MENSAGENS_NAO_LIDAS = False Then
            Aba_Mensagens_Nao_Lidas.IsEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' Indexes 0 to 4 follow the Slider_Menu tab order, from A Fazer Hoje to Mensagens Nao Lidas,
    ''' and any other index does nothing.
    ''' </summary>
    Public Sub Atualizar_Grid(Index As Integer)
        Select Case Index
            Case 0
                _UC_A_Fazer_Hoje.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 1
                _UC_Aniversariantes.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 2
                _UC_Compromissos.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 3
                _UC_Documentos_Vencidos.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 4
                _UC_Mensagens_Nao_Lidas.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)
        End Select
    End Sub

    Private Sub Selection_Changed(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        ' Refreshes only when the parent slider is on index 3; for example, selecting tab 2 then
        ' refreshes Compromissos.
        If Tela_Pai.Slider.SelectedIndex = 3 Then
            Atualizar_Grid(Slider_Menu.SelectedIndex)
        End If
    End Sub
End Class
