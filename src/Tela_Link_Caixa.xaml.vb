' Shows a linked cash-register record in a WPF screen whose data context is a Classe_Link_Caixa
' controller. The constructor turns the caller's number into the record's Ordem, and the Loaded
' handler looks that Ordem up, showing a warning and hiding the screen if it is absent. Two
' buttons read the controller's Linha to open child link screens for the employee and the branch,
' and when either child raises Fechou_Tela, focus returns to B_Voltar. Leaving through B_Voltar or
' Escape hides the screen and raises this screen's own Fechou_Tela.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo

Public Class Tela_Link_Caixa

#Region "Controlador"

    Private _Controlador As New Classe_Link_Caixa
    ''' <summary>
    ''' Ordem of the record to show, set once in the constructor and matched by the Loaded lookup.
    ''' </summary>
    Private _Ordem As Integer

    ''' <summary>
    ''' These WithEvents fields are reassigned each time a child is opened, so Sub_Tela_Fechou
    ''' follows the latest instance.
    ''' </summary>
    Private WithEvents _Tela_Funcionario As Tela_Link_Funcionario
    Private WithEvents _Tela_Filial As Tela_Link_Filial

#End Region

    Public Sub New(ByVal Ordem As Integer, Optional Utilizando_Ordem_Lancamento_Bancario As Boolean = False)
        ' Esta chamada é exigida pelo Windows Presentation Foundation (WPF) Designer.
        InitializeComponent()
        ' Adicione qualquer inicialização depois da chamada InitializeComponent().

        If Utilizando_Ordem_Lancamento_Bancario Then
            _Ordem = _Controlador.Retorna_Caixa_Lancamento(Ordem)
        Else
            _Ordem = _Controlador.Retorna_Caixa_Financeiro(Ordem)
        End If

        ' Define o Data Context
        Me.DataContext = _Controlador

    End Sub


    Private Sub Tela_Carregada() Handles Me.Loaded

        With _Controlador

            ' A False result means no record matches; the dialog's closing action hides the screen
            ' with no callback, so Fechou_Tela is not raised, unlike with B_Voltar.
            If .Acha1(Function(F) F.Ordem = _Ordem) = False Then

                Dialogo.Exibir(Tela_Raiz,
                               Tela_Em_Si,
                               "Atenção",
                               "Conta não encontrada.",
                               Nothing,
                               Nothing,
                               False,
                               "",
                               Tamanhos_Dialogo_Modal.Medio,
                               Nothing,
                               Nothing,
                               Sub() Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing),
                               "",
                               TextAlignment.Center,
                               False,
                               True,
                               False)
                Return
            End If

        End With


        B_Voltar.Focus()

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub


    Public Event Fechou_Tela()

    Private Sub Sub_Tela_Fechou() Handles _Tela_Funcionario.Fechou_Tela, _Tela_Filial.Fechou_Tela
        B_Voltar.Focus()
    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled first so Escape is consumed even when B_Voltar is disabled; any other key
        ' is released to normal handling.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape

                If B_Voltar.IsEnabled = True Then B_Voltar_Click(Nothing, Nothing)

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Nome_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Nome_Funcionario.Click

        ' Zero means the row has no linked employee, so nothing opens; the branch button below
        ' follows the same rule.
        If _Controlador.Linha.Ordem_Usuario_Caixa = 0 Then Exit Sub

        _Tela_Funcionario = New Tela_Link_Funcionario(_Controlador.Linha.Ordem_Usuario_Caixa, True)

        Exibir_Tela(_Tela_Funcionario,
                    Tela_Raiz,
                    Tela_Em_Si,
                    True,
                    300,
                    0,
                    True,
                    Nothing,
                    Nothing,
                    True,
                    _Tela_Funcionario.B_Voltar
                    )

    End Sub

    Private Sub B_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Nome_Filial.Click

        If _Controlador.Linha.Ordem_Filial = 0 Then Exit Sub

        _Tela_Filial = New Tela_Link_Filial(_Controlador.Linha.Ordem_Filial, True)

        Exibir_Tela(_Tela_Filial,
                    Tela_Raiz,
                    Tela_Em_Si,
                    True,
                    300,
                    0,
                    True,
                    Nothing,
                    Nothing,
                    True,
                    _Tela_Filial.B_Voltar
                    )
    End Sub

End Class
