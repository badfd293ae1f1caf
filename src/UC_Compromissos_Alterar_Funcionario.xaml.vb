' Lets the user confirm a replacement employee: the host sets Ordem_Funcionario_Selecionado, and
' F2 or the confirm button either warns about an empty value or raises Retorna_Novo_Funcionario
' and hides the panel, while Escape or the back button only hides it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo

Public Class ChangeCommitmentEmployeeControl
    ''' <summary>
    ''' Grid passed to Exibir as the host for the warning dialog.
    ''' </summary>
    Private _Container As Grid

    Sub New(Container As Grid)
        InitializeComponent()
        _Container = Container
    End Sub

    Public Property Ordem_Funcionario_Selecionado As Integer

    Public Event Retorna_Novo_Funcionario(Ordem As Integer)


    Private Sub UC_Compromissos_Alterar_Funcionario_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F2 and Escape stay handled and do not bubble further, while Case Else lets every other
        ' key pass on.
        e.Handled = True
        Select Case e.Key
            Case Key.F2 : Button_Confirmar_Click()
            Case Key.Escape : Button_Voltar_Click()
            Case Else : e.Handled = False
        End Select
    End Sub


    Private Sub Button_Confirmar_Click() Handles Button_Confirmar.Click

        ' Zero means no employee was chosen, so no event is raised and the panel stays open.
        If Ordem_Funcionario_Selecionado = 0 Then
            Exibir(_Container, Tela_Em_Si, "Atenção", "O campo 'Funcionário' deve ser informado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Combo_Funcionarios, Nothing, "", TextAlignment.Center, False, True, False)
            Combo_Funcionarios.Mensagem_Erro = "O campo 'Funcionários' deve ser informado."
            Exit Sub
        End If

        RaiseEvent Retorna_Novo_Funcionario(Ordem_Funcionario_Selecionado)

        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click
        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

End Class
