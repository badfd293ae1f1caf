' Hosts the financial panels inside Slider_Menu and links each one back to this screen. It
' disables tabs the employee's settings do not allow, and refreshes a panel's grid when its tab is
' selected. Configurar must run first, because Atualizar_Grid, Forca_Pesquisa_Totais and the
' selection handler all use the panel fields it fills. Incrementa_Pesquisa_Terminada counts
' finished searches and tells the totals panel once the fourth one arrives.
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls.JaltaRioSlider
Imports S9_Telas.UC_Detalhes
Imports S9_Telas.UC_Cartoes_Nao_Recebidos
Imports S9_Telas.UC_Cheques_Depositar
Imports S9_Telas.UC_Contas_Pagar
Imports S9_Telas.UC_Contas_Receber
Imports S9_Telas.UC_Totais
Imports S9_Telas.UC_Retirar_Do_Protesto
Imports S9_Telas.UC_Tipos_Protesto_Nao_Recebidos
Imports S9_Telas.UC_Saldo
Imports S9_Telas.CountSearchScreen


Partial Class UC_Telas_Financeiro

    Public Event Pesquisas_Terminadas()

    Public Sub Incrementa_Pesquisa_Terminada()

        ' Untyped Static local, so it is an Object that starts as Nothing and keeps its value
        ' between calls on this instance. Nothing + 1 gives 1 on the first call.
        Static Incrementador

        Incrementador += 1

        ' Four is the number of grids Forca_Pesquisa_Totais refreshes. Nothing here resets the
        ' counter, so the totals panel is notified only on the fourth call. A fifth or later call
        ' reaches 5, 6 and so on and never matches again.
        If Incrementador = 4 Then

            ' Throws InvalidCastException if the Aba_Totais tab holds a control that is not a
            ' UC_Totais.
            CType(Aba_Totais.UserControl, UC_Totais).Pesquisas_Terminadas()

        End If
    End Sub

    Public ReadOnly Property Tela_Pai As CountSearchScreen
        Get
            Return _Tela_Pai
        End Get
    End Property

    'Parametros
    Private _Tela_Pai As CountSearchScreen

    'Variaveis
    Private _UC_Cartoes_Nao_Recebidos As UC_Cartoes_Nao_Recebidos
    Private _UC_Cheques_Depositar As UC_Cheques_Depositar
    Private _UC_Contas_Pagar As UC_Contas_Pagar
    Private _UC_Contas_Receber As UC_Contas_Receber
    Private _UC_Totais As UC_Totais
    Private _UC_Detalhes As UC_Detalhes
    Private _UC_Retirar_Do_Protesto As UC_Retirar_Do_Protesto
    Private _UC_Tipos_Protesto_Nao_Recebidos As UC_Tipos_Protesto_Nao_Recebidos
    Private _UC_Saldo As UC_Saldo

#Region "Funções"

    ''' <summary>
    ''' Gets each panel from the slider menu by its type and passes Me to its Configurar, so each
    ''' panel can reach this screen and its parent.
    ''' </summary>
    Public Sub Configurar(Tela_Pai As CountSearchScreen)

        Me._Tela_Pai = Tela_Pai

        _UC_Cartoes_Nao_Recebidos = Slider_Menu.Retorna_UserControl(Of UC_Cartoes_Nao_Recebidos)
        _UC_Cartoes_Nao_Recebidos.Configurar(Me)

        _UC_Cheques_Depositar = Slider_Menu.Retorna_UserControl(Of UC_Cheques_Depositar)
        _UC_Cheques_Depositar.Configurar(Me)

        _UC_Contas_Pagar = Slider_Menu.Retorna_UserControl(Of UC_Contas_Pagar)
        _UC_Contas_Pagar.Configurar(Me)

        _UC_Contas_Receber = Slider_Menu.Retorna_UserControl(Of UC_Contas_Receber)
        _UC_Contas_Receber.Configurar(Me)

        _UC_Totais = Slider_Menu.Retorna_UserControl(Of UC_Totais)
        _UC_Totais.Configurar(Me)

        _UC_Detalhes = Slider_Menu.Retorna_UserControl(Of UC_Detalhes)
        _UC_Detalhes.Configurar(Me)

        _UC_Retirar_Do_Protesto = Slider_Menu.Retorna_UserControl(Of UC_Retirar_Do_Protesto)
        _UC_Retirar_Do_Protesto.Configurar(Me)

        _UC_Tipos_Protesto_Nao_Recebidos = Slider_Menu.Retorna_UserControl(Of UC_Tipos_Protesto_Nao_Recebidos)
        _UC_Tipos_Protesto_Nao_Recebidos.Configurar(Me)

        _UC_Saldo = Slider_Menu.Retorna_UserControl(Of UC_Saldo)
        _UC_Saldo.Configurar(Me)

        ' A False permission only disables its tab. Nothing here sets IsEnabled back to True, so
        ' calling this again cannot re-enable a tab.
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.CARTOES_A_RECEBER = False Then Aba_Cartoes_Recebidos.IsEnabled = False
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.CHEQUES_A_DEPOSITAR = False Then Aba_Cheques_Depositar.IsEnabled = False
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.CONTAS_A_PAGAR = False Then Aba_Contas_Pagar.IsEnabled = False
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.CONTAS_A_RECEBER = False Then Aba_Contas_Receber.IsEnabled = False
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.TITULOS_A_SEREM_RETIRADOS_PROTESTO = False Then Aba_Retirar_Protesto.IsEnabled = False
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.TITULOS_EM_PROTESTO_NAO_RECEBIDOS = False Then Aba_Protesto_Nao_Recebidos.IsEnabled = False
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.PASSOS_COBRANCAS_FATURA = False Then Aba_Detalhes.IsEnabled = False
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.SALDO_CAIXAS = False Then Aba_Saldo_Caixas.IsEnabled = False

        ' The totals tab stays enabled if any one of the four totals permissions is True. For
        ' example, TOTAIS_CONTAS_A_PAGAR = True alone keeps it enabled.
        If Tela_Pai.Controlador.Configuracoes_Funcionarios.TOTAIS_CARTOES_A_RECEBER = False And
            Tela_Pai.Controlador.Configuracoes_Funcionarios.TOTAIS_CHEQUES_A_DEPOSITAR = False And
            Tela_Pai.Controlador.Configuracoes_Funcionarios.TOTAIS_CONTAS_A_PAGAR = False And
            Tela_Pai.Controlador.Configuracoes_Funcionarios.TOTAIS_CONTAS_A_RECEBER = False Then Aba_Totais.IsEnabled = False

    End Sub

    ''' <summary>
    ''' Refreshes cards, cheques, payables and receivables, which are the four grids counted by
    ''' Incrementa_Pesquisa_Terminada.
    ''' </summary>
    Public Sub Forca_Pesquisa_Totais()
        Atualizar_Grid(0)
        Atualizar_Grid(1)
        Atualizar_Grid(2)
        Atualizar_Grid(3)
    End Sub

    ''' <summary>
    ''' Index follows the slider's item order, where 4 is totals, which takes no settings argument.
    ''' Any index outside 0 to 8 matches no Case and does nothing.
    ''' </summary>
    Public Sub Atualizar_Grid(Index As Integer)

        Select Case Index

            Case 0 : _UC_Cartoes_Nao_Recebidos.Atualizar_Grid(Me.Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 1 : _UC_Cheques_Depositar.Atualizar_Grid(Me.Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 2 : _UC_Contas_Pagar.Atualizar_Grid(Me.Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 3 : _UC_Contas_Receber.Atualizar_Grid(Me.Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 4 : _UC_Totais.Atualizar_Grid()
            Case 5 : _UC_Detalhes.Atualizar_Grid(Me.Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 6 : _UC_Retirar_Do_Protesto.Atualizar_Grid(Me.Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 7 : _UC_Tipos_Protesto_Nao_Recebidos.Atualizar_Grid(Me.Tela_Pai.Controlador.Configuracoes_Funcionarios)
            Case 8 : _UC_Saldo.Atualizar_Grid(Me.Tela_Pai.Controlador.Configuracoes_Funcionarios)

        End Select

    End Sub

#End Region

#Region "Eventos"

    Private Sub Selection_Changed(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        ' Refreshes only while the parent screen's slider is at index 2. The grid refreshed is
        ' chosen by this menu's selected index, so the menu's item order must match the Case
        ' mapping in Atualizar_Grid.
        If Me.Tela_Pai.Slider.SelectedIndex = 2 Then Me.Atualizar_Grid(Slider_Menu.SelectedIndex)
    End Sub

#End Region

End Class
