' Partial code-behind for a WPF control that configures From/To code ranges for clients,
' suppliers, resellers, commissioned agents, employees and other parties. It exposes the code
' field length limit, which depends on an environment flag. It opens a help popup from a button.
' Whenever either box of a pair changes after the control has loaded, it clears the error messages
' on both boxes of that pair.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes

Partial Public Class CliForConfiguracoesFaixaCodigo

  ''' <summary>
  ''' The code field length limit is 11 when Ambiente.Clientes.LanreTor_S is true, otherwise 10.
  ''' </summary>
  Public ReadOnly Property Tamanho_Limite_Campo_Codigo() As Int64
    Get
      If Ambiente.Clientes.LanreTor_S = True Then
        Return 11
      Else
        Return 10
      End If
    End Get
  End Property

  '### DEMAIS SUB ###
#Region "Demais Sub"

  Private Sub B_Ajuda_Faixa_Codigos_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Faixa_Codigos.MouseUp

    ' Being Static, the reference outlives each call, so later clicks can see whether the popup
    ' from an earlier click is still open.
    Static Janela_Ajuda_Faixa_Codigos As Ajuda_Faixa_Codigos_CliFor

    ' A new popup is built and shown only when none exists or the previous one is closed, so
    ' repeated clicks never stack windows.
    If Not (Janela_Ajuda_Faixa_Codigos IsNot Nothing AndAlso Janela_Ajuda_Faixa_Codigos.Situacao <> JaltaRioPopup_Situacao.Fechada) Then
      Janela_Ajuda_Faixa_Codigos = New Ajuda_Faixa_Codigos_CliFor
      Janela_Ajuda_Faixa_Codigos.Mostrar(Me, B_Ajuda_Faixa_Codigos, Nothing)
    End If

    ' Moves keyboard focus off the help button to the next element in tab order.
    MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

  End Sub

  ''' <summary>
  ''' One handler serves both ends of the client range, so editing either end clears the messages on
  ''' both boxes.
  ''' </summary>
  Private Sub Cliente_Ate_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Cliente_Ate.TextChanged, Cliente_De.TextChanged

    ' TextChanged can fire before the control is loaded; those events are ignored and leave the
    ' messages untouched.
    If IsLoaded = False Then Return

    Cliente_De.Mensagem_Erro = ""
    Cliente_Ate.Mensagem_Erro = ""

  End Sub
  ''' <summary>
  ''' Same pairing rule as the client range, applied to the supplier boxes.
  ''' </summary>
  Private Sub Fornecedor_Ate_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Fornecedor_De.TextChanged, Fornecedor_Ate.TextChanged

    If IsLoaded = False Then Return

    Fornecedor_De.Mensagem_Erro = ""
    Fornecedor_Ate.Mensagem_Erro = ""

  End Sub
  Private Sub Revendedor_Ate_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Revendedor_De.TextChanged, Revendedor_Ate.TextChanged

    If IsLoaded = False Then Return

    Revendedor_De.Mensagem_Erro = ""
    Revendedor_Ate.Mensagem_Erro = ""

  End Sub
  Private Sub Comissionado_Ate_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Comissionado_De.TextChanged, Comissionado_Ate.TextChanged

    If IsLoaded = False Then Return

    Comissionado_De.Mensagem_Erro = ""
    Comissionado_Ate.Mensagem_Erro = ""

  End Sub
  Private Sub Funcionario_Ate_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Funcionario_De.TextChanged, Funcionario_Ate.TextChanged

    If IsLoaded = False Then Return

    Funcionario_De.Mensagem_Erro = ""
    Funcionario_Ate.Mensagem_Erro = ""

  End Sub
  ''' <summary>
  ''' Same pattern for the last range pair, covering the other parties.
  ''' </summary>
  Private Sub Outros_Ate_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Outros_De.TextChanged, Outros_Ate.TextChanged

    If IsLoaded = False Then Return

    Outros_De.Mensagem_Erro = ""
    Outros_Ate.Mensagem_Erro = ""

  End Sub

#End Region

End Class
