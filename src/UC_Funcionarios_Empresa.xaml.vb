' Code-behind for a user control that holds an employee's company-related fields and belongs to a
' parent Tela_Funcionarios screen. Two help buttons each open a popup, and the new-supplier button
' shows a NewSupplierEmployeeControl over the parent's screens. It first asks for confirmation
' when the parent's current row has a nonzero Ordem_Cli_For. Tela_Pai must be assigned before that
' button is used.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes

Public Class UC_Funcionarios_Empresa

#Region "Inicialização"
    Inherits UserControl

    Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Set by the owner; B_Novo_Fornecedor_Click and Insere_Tela_Novo_Fornecedor read its members
    ''' without a null check.
    ''' </summary>
    Public Property Tela_Pai As Tela_Funcionarios

#End Region

#Region "Botões Ajuda"

    Private dlb As Ajuda_Insalubridade_Funcionarios
    Private Sub B_Ajuda_Insalubridade_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Insalubridade.MouseUp
        ' A new popup is built only when none exists yet or the previous one is already closing,
        ' so repeated clicks while one is open do not stack popups; the field keeps the last
        ' instance for this check.
        If dlb Is Nothing OrElse dlb.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then
            dlb = New Ajuda_Insalubridade_Funcionarios
            dlb.Mostrar(Me, B_Ajuda_Insalubridade)
        End If

    End Sub

    Private dlc As Ajuda_Vales_Funcionarios
    Private Sub B_Ajuda_Vale_Funcionarios_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Vale_Funcionarios.MouseUp
        If dlc Is Nothing OrElse dlc.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then
            dlc = New Ajuda_Vales_Funcionarios
            dlc.Mostrar(Me, B_Ajuda_Vale_Funcionarios)
        End If

    End Sub

#End Region

#Region "Horários"

    Private Sub Uteis_Primeiro_Per1_LostFocus(sender As Object, e As RoutedEventArgs) Handles Uteis_Primeiro_Per1.LostFocus, _
        Uteis_Primeiro_Per2.LostFocus, Uteis_Segundo_Per1.LostFocus, Uteis_Segundo_Per2.LostFocus, Uteis_Terceiro_Per1.LostFocus, _
        Uteis_Terceiro_Per2.LostFocus, Sabados_Primeiro_Per1.LostFocus, Sabados_Primeiro_Per2.LostFocus, Sabados_Segundo_Per1.LostFocus, _
        Sabados_Segundo_Per2.LostFocus, Sabados_Terceiro_Per1.LostFocus, Sabados_Terceiro_Per2.LostFocus, Domingos_Primeiro_Per1.LostFocus, _
        Domingos_Primeiro_Per2.LostFocus, Domingos_Segundo_Per1.LostFocus, Domingos_Segundo_Per2.LostFocus, Domingos_Terceiro_Per1.LostFocus, _
        Domingos_Terceiro_Per2.LostFocus


    End Sub


#End Region

    Private Sub B_Novo_Fornecedor_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo_Fornecedor.Click

        ' A nonzero value leads to the dialog asking whether to replace the employee's
        ' registration; zero goes straight to the new screen.
        If Tela_Pai.Controlador.Linha.Ordem_Cli_For <> 0 Then
            Dim d As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Deseja substituir o cadastro do Funcionário?", {"Sim", "Não"}, _
                {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, False, "", True, False)
            ' The choice arrives later through dld, which stops only when "Não" was selected and
            ' otherwise opens the screen.
            AddHandler d.Dialogo_Concluido, AddressOf dld
        Else
            Insere_Tela_Novo_Fornecedor()
        End If

    End Sub

    Private Sub Insere_Tela_Novo_Fornecedor()
        Dim tf As New NewSupplierEmployeeControl(Tela_Pai)

        ' The callback puts focus on the new control's code field.
        Modulo_Animacoes.Exibir_Tela(tf, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Sub() tf.Informar_Codigo.Focus(), Nothing, True, Nothing)

    End Sub

    Private Sub dld(d As Dialogo, args As Dialogo_Concluido_EventArgs)

        If d.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        Insere_Tela_Novo_Fornecedor()

    End Sub

End Class
