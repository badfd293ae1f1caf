' Code-behind for the carrier's price editor: it records which state is being edited and adds or
' removes weight bands through the parent screen's controller, reporting failures in a modal
' dialog.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls

Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Tela_Transportadora_Precos

    ''' <summary>
    ''' Must be set before any handler runs, because Controlador reads through it on every event.
    ''' </summary>
    Public Tela_Pai As UC_Tela_Transportadora

    Private ReadOnly Property Controlador As Classe_Frete_Transportadora
        Get
            Return Tela_Pai.Controlador
        End Get
    End Property

    Private Sub Combo_Estado_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Estado.SelectionChanged

        ' A cleared selection yields Nothing, so the last recorded state order is kept.
        If Me.Controlador.Controlador_Frete_Estado.Estado_Selecionado IsNot Nothing Then

            Me.Controlador.Controlador_Transportadora.Linha.Ordem_Ultimo_Estado_Editado = Me.Controlador.Controlador_Frete_Estado.Estado_Selecionado.Ordem

        End If

    End Sub

    Private Sub B_Adicionar_Peso_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Peso.Click
        Dim _controle_erro As Control = B_Adicionar_Peso

        Me.Tela_Pai.DChecker.Forcar_Carregar(True)

        Try
            Me.Controlador.Controlador_Frete_Estado.Adiciona_Peso()
            Me.Peso_Inicial.Focus()

        Catch ex As Exception

            ' Only these two exact messages move the error target and text to the final-weight
            ' field; any other failure points at the button.
            If ex.Message = "O campo 'Peso Final' não pode ser igual a zero. Favor corrigir." OrElse ex.Message = "O campo 'Peso Final' não pode ser inferior ao campo 'Peso Inicial'. Favor corrigir." Then
                _controle_erro = Me.Peso_Final_Por_Peso
                Me.Peso_Final_Por_Peso.Mensagem_Erro = ex.Message
            End If

            Dim _dialogo = New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, _controle_erro, False, "", True, False)

        End Try

    End Sub

    Private Sub B_Apagar_Peso_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Peso.Click
        ' With nothing selected it warns and returns before Forcar_Carregar is called.
        If Me.Datagrid_Precos.SelectedItems.Count = 0 Then
            Dim _dialogo = New Dialogo(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_em_Si, "Atenção", "Selecione ao menos uma linha para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Me.Tela_Pai.B_Gravar, False, "", True, False)
            Exit Sub
        End If

        Me.Tela_Pai.DChecker.Forcar_Carregar(True)

        ' Takes a snapshot of the selection, so the list passed stays fixed while removal changes
        ' the grid.
        Dim _selecionados = Me.Datagrid_Precos.SelectedItems.Cast(Of Frete_Peso).ToList

        Me.Controlador.Controlador_Frete_Estado.Remove_Pesos(_selecionados)
    End Sub

End Class
