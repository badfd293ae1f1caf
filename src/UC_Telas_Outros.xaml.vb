' Hosts two tabs in Slider_Menu, one for pending contacts and one for employee birthdays.
' Configurar must run first: it stores the parent screen, retrieves both child controls from
' Slider_Menu and hands them this screen. It also disables either tab when the parent's employee
' settings turn that feature off. Each later selection change refreshes the child at the selected
' index, passing along those settings.
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports Microsoft.VisualBasic
Imports TXTextControl
Imports System.Windows
Imports S9_Funcoes
Imports S9_Funcoes.Fila.Notificacao
Imports System.Windows.Media.Animation

Public Class UC_Telas_Outros

#Region "Variáveis"

    Private _UC_Contatos_Pendentes As UC_Contatos_Pendentes
    Private _UC_Funcionarios_Aniversariantes As UC_Funcionarios_Aniversariantes
#End Region

#Region "Propriedades"

    Private _Tela_Pai As CountSearchScreen
    Public ReadOnly Property Tela_Pai() As CountSearchScreen
        Get
            Return _Tela_Pai
        End Get
    End Property

#End Region

#Region "Funções"


    Public Sub Configurar(Tela_Pai As CountSearchScreen)

        _Tela_Pai = Tela_Pai

        ' Both child controls come from Slider_Menu itself rather than being created here, and
        ' each is given this screen as its parent.
        _UC_Contatos_Pendentes = Slider_Menu.Retorna_UserControl(Of UC_Contatos_Pendentes)()
        _UC_Contatos_Pendentes.Configurar(Me)

        _UC_Funcionarios_Aniversariantes = Slider_Menu.Retorna_UserControl(Of UC_Funcionarios_Aniversariantes)()
        _UC_Funcionarios_Aniversariantes.Configurar(Me)

        ' Disabled tabs stay visible but cannot be selected.
        If Not Tela_Pai.Controlador.Configuracoes_Funcionarios.CONTATOS_PENDENTES Then
            Aba_Contatos_Pendentes.IsEnabled = False
        End If

        If Not Tela_Pai.Controlador.Configuracoes_Funcionarios.ANIVERSARIOS_FUNCIONARIOS_ATE_UMA_SEMANA Then
            Aba_Aniversariantes.IsEnabled = False
        End If


    End Sub

#End Region

#Region "Sub-Rotinas"

    ''' <summary>
    ''' Index 0 refreshes pending contacts and index 1 refreshes birthdays; any other index does
    ''' nothing. The child fields are only set by Configurar, so this must not run before it.
    ''' </summary>
    Public Sub Atualizar_Grid(Index As Integer)


        Select Case Index

            Case 0
                _UC_Contatos_Pendentes.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)

            Case 1
                _UC_Funcionarios_Aniversariantes.Atualizar_Grid(Tela_Pai.Controlador.Configuracoes_Funcionarios)


        End Select

    End Sub

    Private Sub Selection_Changed(sender As Object, e As Controls.SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged

        ' Refreshes only when the parent's Slider has a selection, since an index of -1 means
        ' none.
        If Tela_Pai.Slider.SelectedIndex >= 0 Then

            Atualizar_Grid(Slider_Menu.SelectedIndex)

        End If

    End Sub

#End Region

End Class
