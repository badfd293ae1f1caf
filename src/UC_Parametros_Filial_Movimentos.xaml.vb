' Handles two actions on this parameters panel: a lookup click on the Funcionario field opens a
' search through the parent screen's controller, and a mouse-up on the help button shows a popup.
' The lookup handler reads Tela_Pai, so that property must be set before it runs.
#Region "Imports"

Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao

#End Region

Public Class UC_Parametros_Filial_Movimentos

    Public Property Tela_Pai As Tela_Parametros_Filial

#Region "Funcionário"

    Private Sub Funcionario_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario.Clicou_Lupa
        ' Funcionario is passed twice, along with its current text; the root and own screen
        ' references come from Tela_Pai.
        Tela_Pai.Controlador.Detalhe_Funcionario_Compra.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Funcionários - Busca",
                                                         Funcionario, Nothing, Funcionario.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                                         Funcionario, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub

    ' Ajudas
    Private Sub B_Ajuda_Verifica_Estoque_Ideal_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Verifica_Estoque_Ideal.MouseUp
        ' The Static local keeps the same popup reference across clicks of this handler.
        Static chama_Ajuda_Verifica_Estoque_Ideal As Ajuda_Verifica_Estoque_Ideal
        ' A new popup is created only when none exists or the last one was closed, so clicks while
        ' it is open do nothing.
        If chama_Ajuda_Verifica_Estoque_Ideal Is Nothing OrElse chama_Ajuda_Verifica_Estoque_Ideal.Situacao = JaltaRioPopup_Situacao.Fechada Then
            chama_Ajuda_Verifica_Estoque_Ideal = New Ajuda_Verifica_Estoque_Ideal
            chama_Ajuda_Verifica_Estoque_Ideal.Mostrar(Me, B_Ajuda_Verifica_Estoque_Ideal, Nothing)
        End If
    End Sub

#End Region
End Class
