' A WPF user control collects a start and an end date. It checks that both dates are filled and
' that the start is not after the end, then hands the pair to its owner by raising
' Data_Adicionada. Leaving without a result raises Fechou_Sem_Adicionar, through Escape or the
' back button. Validation errors appear in a modal dialog on the root screen, which is reached
' through the parent passed to the constructor.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls

Public Class UC_Adicionar_Datas

#Region "EVENTOS"

    Public Event Data_Adicionada(ByVal Data As Classe_Vendas_Por_Periodo_Relatorio_Datas)
    Public Event Fechou_Sem_Adicionar()

#End Region

#Region "VARIAIVEIS"

    ''' <summary>
    ''' This parent is used only to reach Tela_Pai.Tela_Raiz and Tela_Em_Si for error dialogs, so it
    ''' must be set before any validation runs.
    ''' </summary>
    Private _Tela_Pai As UC_Rel_Vendas_Varios_Periodos_Geral

#End Region

#Region "CONSTRUTORES"

    Public Sub New(ByVal Tela_Pai As UC_Rel_Vendas_Varios_Periodos_Geral)

        InitializeComponent()

        _Tela_Pai = Tela_Pai

    End Sub

#End Region

#Region "PROCEDIMENTOS - TELA"

    Private Sub UC_Adicionar_Datas_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' Puts the cursor in the start date so the user can type right away.
        Dtp_Inicial.Focus()

    End Sub

    Private Sub Adicionar_Data()

        ' Limpa mensagens de erro no form
        Limpa_Mensagens_Erro(Me)

        ' Verifica se a data inicial foi preenchida
        If Dtp_Inicial.Data_Selecionada Is Nothing Then
            Dtp_Inicial.Mensagem_Erro = "O campo 'Data Inicial' deve ser preenchido. Favor corrigir."
            Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Pai.Tela_Em_Si,
                           "Atenção", "O campo 'Data Inicial' deve ser preenchido. Favor corrigir.", Nothing, Nothing,
                           False, "", Tamanhos_Dialogo_Modal.Medio, Value_Focus:=Dtp_Inicial)
            Dtp_Inicial.Focus()
            Exit Sub
        End If

        ' Verifica se a data final foi preenchida
        If Dtp_Final.Data_Selecionada Is Nothing Then
            Dtp_Final.Mensagem_Erro = "O campo 'Data Final' deve ser preenchido. Favor corrigir."
            Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Pai.Tela_Em_Si,
                           "Atenção", "O campo 'Data Final' deve ser preenchido. Favor corrigir.", Nothing, Nothing,
                           False, "", Tamanhos_Dialogo_Modal.Medio, Value_Focus:=Dtp_Final)
            Dtp_Final.Focus()
            Exit Sub
        End If

        ' Vefirica se o periodo foi preechido de forma correta
        If Dtp_Inicial.Data_Selecionada > Dtp_Final.Data_Selecionada Then

            ' Only a start strictly later than the end is rejected. For example, 05/03 to 05/03 is
            ' accepted as a one-day period, while 06/03 to 05/03 is rejected.
            Dtp_Inicial.Mensagem_Erro = "O campo 'Data Inicial' não pode ser superior ao campo 'Data Final'. Favor corrigir."
            Dialogo.Exibir(_Tela_Pai.Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Pai.Tela_Em_Si,
                           "Atenção", "O campo 'Data Inicial' não pode ser superior ao campo 'Data Final'. Favor corrigir.", Nothing, Nothing,
                           False, "", Tamanhos_Dialogo_Modal.Medio, Value_Focus:=Dtp_Inicial)
            Dtp_Inicial.Focus()
            Exit Sub

        End If

        ' The period is only passed on to the parent. This control keeps no list, so duplicate
        ' periods are not filtered here.
        Dim Data As New Classe_Vendas_Por_Periodo_Relatorio_Datas

        ' Both pickers were checked for empty values above, so these conversions always have a
        ' value to convert.
        Data.Data_Final = CType(Dtp_Final.Data_Selecionada, Date)
        Data.Data_Inicial = CType(Dtp_Inicial.Data_Selecionada, Date)

        ' Lanca evento para a tela pai
        RaiseEvent Data_Adicionada(Data)

    End Sub

    Private Sub B_Adicionar_Click() Handles B_Adicionar.Click

        Adicionar_Data()

    End Sub

    Private Sub UC_Adicionar_Datas_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled first and reset in Case Else, so only Escape and F2 stop the
        ' event from going further.
        e.Handled = True
        Select Case e.Key

            Case Key.Escape

                RaiseEvent Fechou_Sem_Adicionar()

            Case Key.F2

                ' F2 follows the button's enabled state, so disabling B_Adicionar also disables
                ' the shortcut.
                If B_Adicionar.IsEnabled Then
                    B_Adicionar_Click()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Voltar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Voltar.Click

        ' Has the same effect as pressing Escape.
        RaiseEvent Fechou_Sem_Adicionar()

    End Sub

#End Region

End Class
