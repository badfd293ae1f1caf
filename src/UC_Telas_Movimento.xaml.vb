' Hosts three warning tabs in Slider_Menu (open counts, pending purchase orders, products without
' stock) and reloads whichever one is selected. Configurar must run first: it stores the parent
' screen, takes each child control from Slider_Menu and passes itself to it. The employee settings
' decide which tabs are disabled. A selection change reloads the matching child grid only while
' the parent's slider is at index 1.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls

Public Class UC_Telas_Movimento
    Inherits UserControl


    Public ReadOnly Property Tela_Pai As CountSearchScreen 'Tela Mãe
    Dim _UC_Contagens_Abertas As UC_Contagens_Abertas
    Dim _UC_Pedidos_Pendentes As UC_Pedidos_Pendentes
    Dim _UC_Produtos_Sem_Estoque As UC_Produtos_Sem_Estoque

#Region "Construtores "

    Sub New()
        '
        ' OK
        '
        ' < Sumário >
        '   Construtor da tela
        ' < /Sumário >
        '
        ' < Histórico >
        '   TACLA-618 - [26/12/21] - Criação 
        ' < /Histórico >
        '

        InitializeComponent()

    End Sub

    Public Sub Configurar(Tela_Pai As CountSearchScreen)
        '
        ' OK
        '
        ' < Sumário >
        '   Configurar a criação da tela 
        ' < /Sumário >
        '
        ' < Histórico >
        '   TACLA-618 - [26/12/21] - Criação 
        ' < /Histórico >
        '

        _Tela_Pai = Tela_Pai

        ' The children's Configurar sets their DataContext to their controller, which they reach
        ' through this control's Tela_Pai, so _Tela_Pai must be set before these calls.
        _UC_Contagens_Abertas = Slider_Menu.Retorna_UserControl(Of UC_Contagens_Abertas)
        _UC_Contagens_Abertas.Configurar(Me)

        _UC_Pedidos_Pendentes = Slider_Menu.Retorna_UserControl(Of UC_Pedidos_Pendentes)
        _UC_Pedidos_Pendentes.Configurar(Me)

        _UC_Produtos_Sem_Estoque = Slider_Menu.Retorna_UserControl(Of UC_Produtos_Sem_Estoque)
        _UC_Produtos_Sem_Estoque.Configurar(Me)


        'TACLA-957 - [14/07/2022] - Inicio

        If Not Tela_Pai.Controlador.Configuracoes_Funcionarios.CONTAGENS_ESTOQUE_ANDAMENTO Then
            ' Tabs are only ever disabled here, never re-enabled, so the settings apply as read
            ' when Configurar runs.
            Aba_Contagens_Abertas.IsEnabled = False
        End If

        If Not Tela_Pai.Controlador.Configuracoes_Funcionarios.PEDIDOS_COMPRA_NAO_RECEBIDOS Then
            Aba_Pedidos_Pendentes.IsEnabled = False
        End If

        If Not Tela_Pai.Controlador.Configuracoes_Funcionarios.PRODUTOS_ESTOQUE_ZERO_NEGATIVO Then
            Aba_Produtos_Estoque.IsEnabled = False
        End If
    End Sub

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Index is the Slider_Menu tab position: 0 counts, 1 orders, 2 stock. Any other value
    ''' refreshes nothing. The child fields stay Nothing until Configurar runs.
    ''' </summary>
    Public Sub Atualizar_Grid(Index As Integer)
        '
        ' OK
        '
        ' < Histórico >
        '   TACLA-618 - [26/12/21] - Criação 
        ' < /Histórico >
        '

        Select Case Index
            Case 0
                _UC_Contagens_Abertas.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)

            Case 1

                _UC_Pedidos_Pendentes.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)

            Case 2

                _UC_Produtos_Sem_Estoque.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)

        End Select



    End Sub

#End Region

#Region "Eventos"

    Private Sub Selection_Changed(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged

        'verifica se a aba de avisos esta aberta
        If CType(Tela_Pai.Slider, JaltaRioControls.JaltaRioSlider).SelectedIndex = 1 Then
            ' Tab switches made while the parent slider is at any index other than 1 trigger no
            ' reload.
            Atualizar_Grid(CType(Slider_Menu, JaltaRioControls.JaltaRioSlider).SelectedIndex)
        End If

    End Sub

#End Region

End Class
