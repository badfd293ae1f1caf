' WPF user control for the general client/supplier configuration settings. It opens a help popup
' for default fields and clears the error message on an extra-field name box when that field's
' checkbox is unchecked. When Corporate is not enabled, choosing the commissioned type shows a
' warning dialog and puts the previous type back. The parent screen in Tela_Pai must be set before
' that can happen.
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes

#Region "Classes"
Public Class UC_Cli_For_Configuracoes_Geral

#Region "Variaveis Globais"
    ''' <summary>
    ''' The warning dialog in Tipo_SelectionChanged reads Tela_Raiz and Tela_Em_Si from this, so it
    ''' must be assigned before the type can change.
    ''' </summary>
    Property Tela_Pai As Cli_For_Configuracoes
#End Region

    Private Sub B_Ajuda_Campos_Padroes_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Campos_Padroes.MouseUp
        ' Static keeps a single popup across clicks, and a new one is created only when none
        ' exists or the last one is closed.
        Static Ajuda As Ajuda_Campos_Padroes_CliFor

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda = New Ajuda_Campos_Padroes_CliFor
            Ajuda.Mostrar(Me, B_Ajuda_Campos_Padroes)
        End If

        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub Extra_Unchecked(sender As Object, e As RoutedEventArgs) Handles Extra1.Unchecked, Extra2.Unchecked, Extra3.Unchecked
        Dim Extra = DirectCast(e.OriginalSource, CheckBox)

        If Extra Is Nothing Then Exit Sub

        ' Matching on Name clears the error only on the field paired with the checkbox that was
        ' unchecked.
        Select Case Extra.Name
            Case Extra1.Name : Nome_Campo_Extra1.Mensagem_Erro = String.Empty
            Case Extra2.Name : Nome_Campo_Extra2.Mensagem_Erro = String.Empty
            Case Extra3.Name : Nome_Campo_Extra3.Mensagem_Erro = String.Empty
        End Select
    End Sub

    Private Sub Tipo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Tipo.SelectionChanged
        'O crm, mostra um aviso dizendo que o tipo vendedor não pode ser utilizado no plano desta licença
        Static Alterando As Boolean = False

        If Alterando Then Exit Sub

        If Ambiente.Seguranca.Habilita_Corporate = False Then
            If Tipo.SelectedValue = Enumerador.Tipos_Cliente.COMISSIONADO.Ler_Codigo Then
                ' Nothing here compares as 0, so a first selection with no previous item exits
                ' without warning.
                If e.RemovedItems.Count = Nothing Then Exit Sub

                Call Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                    "Atenção",
                                    "O tipo " & Ambiente.Sistema.Texto_Editavel_Comissionado & " é exclusivo das versões Corporate / Corporate Plus.",
                                    Nothing, Nothing, False, "",
                                    Tamanhos_Dialogo_Modal.Modal_Menor,
                                    Nothing, Tipo, Nothing, "",
                                    TextAlignment.Center, False, True, False)

                If e.RemovedItems.Count > Nothing Then

                    Alterando = True
                    Tipo.SelectedValue = DirectCast(e.RemovedItems(Nothing), JaltaRio_Funcoes.Enum_Combo).Codigo


                    ' Pulls the bound source value back into the combo after the programmatic
                    ' reset.
                    Tipo.GetBindingExpression(Controls.Primitives.Selector.SelectedValueProperty).UpdateTarget()
                    Alterando = False
                End If
            End If
        End If



    End Sub
  
End Class
#End Region
