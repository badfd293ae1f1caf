' A WPF control that asks for an employee code and password while a grey wait overlay covers a
' host grid and another grid is disabled. The constructor adds the overlay and the control to the
' container and fades them in. Leaving the code box looks the employee up and caches it in
' _Funcionario. Confirm checks the password before hiding, and cancel clears the cache before
' hiding. Hiding fades out, removes both elements, re-enables the grid and then raises
' Dialogo_Concluido with whatever is cached.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados.S9DbContext
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports System.Data.SqlClient

Public Class UC_Funcionario_Senha

    Private _Container As Grid
    Private _Container_Desabilitar As Grid
    Private _Tela_Espera As Espera_Cinza
    Private _Funcionario As Funcionarios

    Public Event Dialogo_Concluido(e As Funcionarios)

    Sub New(Container As Grid, Container_Desabilitar As Grid, Titulo As String)

        InitializeComponent()

        _Container = Container
        _Container_Desabilitar = Container_Desabilitar

        Cab_Nome_Func_Senha.Text = Titulo

        ' colocar a janela de espera
        _Tela_Espera = New Espera_Cinza
        ' The overlay is added before Me, so the control sits above it in the Grid's drawing
        ' order.
        _Container.Children.Add(_Tela_Espera)
        _Container.Children.Add(Me)
        ' The grid stays disabled until Conclui_Ocultar re-enables it.
        _Container_Desabilitar.IsEnabled = False

        ' animar a espera
        Animar_Opacidade(_Tela_Espera, 0, 1, 100, 0, Nothing, True)

        Animar_Opacidade(Me, 0, 1, 100, 0, AddressOf Conclui_Mostrar, True)
    End Sub
    Private Sub Conclui_Mostrar()
    End Sub
    Public ReadOnly Property Funcionario As Funcionarios
        Get
            Return _Funcionario
        End Get
    End Property
    Public Sub Ocultar()
        ' animar sumiço
        Animar_Opacidade(Me, -1, 0, 100, 0, AddressOf Conclui_Ocultar, True)
    End Sub
    Private Sub Conclui_Ocultar()
        ' retirar a janela de espera
        _Container.Children.Remove(_Tela_Espera)
        _Container.Children.Remove(Me)
        _Container_Desabilitar.IsEnabled = True
        ' The argument is Nothing after a cancel or after a code that matched no employee.
        RaiseEvent Dialogo_Concluido(_Funcionario)
    End Sub
    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus
        Nome.Text = ""
        ' The old result is cleared first, so an invalid code never leaves a stale employee for
        ' confirm to accept.
        _Funcionario = Nothing

        If IsNumeric(Codigo.Text) = False Then Exit Sub
        If Codigo.Text = "" Then Exit Sub
        ' Codes such as "0" or "-3" pass IsNumeric but are rejected here, before any query runs.
        If Val(Codigo.Text) < 1 Then Exit Sub

        Using Contexto = Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        ' Only the listed columns are copied into a new Funcionarios. FirstOrDefault yields
        ' Nothing when no row matches.
        Dim qFuncs = From Func In Contexto.Set(Of Funcionarios)()
                     Where Func.Codigo = Codigo.Text
                     Select Funcionarios = New Funcionarios With {.Codigo = Func.Codigo,
                                                                  .Apelido = Func.Apelido,
                                                                  .Ordem = Func.Ordem,
                                                                  .Superusuario = Func.Superusuario,
                                                                  .Inativo = Func.Inativo,
                                                                  .Senha = Func.Senha}
        _Funcionario = qFuncs.FirstOrDefault
        End Using
        If IsNothing(_Funcionario) Then Exit Sub

        Nome.Text = _Funcionario.Apelido
    End Sub

    Private Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
        _Funcionario = Nothing
        Ocultar()
    End Sub

    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar.Click
        If IsNothing(_Funcionario) Then Exit Sub
        If _Funcionario.Apelido = "" Then Exit Sub

        ' When the password does not match, a message is shown and the dialog stays open so the
        ' user can retry.
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Senha_Confere(_Funcionario.Senha, Senha.Password) Then
            Dim Msg As New Dialogo_Modal With {.Texto = "Senha incorreta."}
            Extensoes_Opacidade.Exibir(Msg, 100, 0, Nothing, True)
            Exit Sub
        End If

        Ocultar()
    End Sub

End Class
