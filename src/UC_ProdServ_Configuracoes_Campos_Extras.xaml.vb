' Cleans up and resets feedback on three search boxes and three extra-field name boxes, reacting
' only to control events. When any of these boxes loses focus, every underscore is removed from
' its text. Typing in the second or third search box clears the warning and error messages shown
' on the first search box. Unchecking an extra-field checkbox clears both messages on its matching
' name box. The handlers share no state beyond the controls and need no call order.
#Region "Imports"
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados.S9_Allin

Imports System.Data.Entity
Imports System.Data.Linq.DataContext

Imports S9_Telas.S9_Diversos
Imports S9_Telas.S9_Objetos_de_Excecao

Imports S9_Ambiente.S9_Funcoes_Ambiente

Imports S9_Classes.S9_Funcoes

Imports S9_Sync_Classes.S9_Classes_de_Dados.ModuloAdmin.TabelaCadastralEmpresas
Imports S9_Sync_Classes.S9_Classes_de_Dados.ModuloPdv.TabelasPdv

Imports S9_Utilitarios_Dados.S9_Classe_Dados.BaseDados
Imports S9_Utilitarios_Dados.S9_Classe_Dados.Log
Imports S9_Utilitarios_Dados.S9_Classe_Dados.TabelasCadastrais
Imports S9_Utilitarios_Dados.S9_Classe_Dados.TabelasEstoque

Imports S9_Objetos
#End Region

Partial Public Class ProductServiceExtraFieldsSettings
#Region "Validações dos Campos"
    ''' <summary>
    ''' Replace removes every underscore, not just leading or trailing ones, so "_ab_c" becomes
    ''' "abc" when the box loses focus.
    ''' </summary>
    Private Sub Pesquisa1_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Pesquisa1.LostFocus
        Pesquisa1.Text = Replace(Pesquisa1.Text, "_", "")
    End Sub
    Private Sub Pesquisa2_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Pesquisa2.LostFocus
        Pesquisa2.Text = Replace(Pesquisa2.Text, "_", "")
    End Sub
    Private Sub Pesquisa3_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Pesquisa3.LostFocus
        Pesquisa3.Text = Replace(Pesquisa3.Text, "_", "")
    End Sub
    ''' <summary>
    ''' Name boxes get the same underscore stripping as the search boxes, so a stored name such as
    ''' "Cor_1" ends up as "Cor1".
    ''' </summary>
    Private Sub Nome_Campo_Extra1_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Nome_Campo_Extra1.LostFocus
        Nome_Campo_Extra1.Text = Replace(Nome_Campo_Extra1.Text, "_", "")
    End Sub
    Private Sub Nome_Campo_Extra2_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Nome_Campo_Extra2.LostFocus
        Nome_Campo_Extra2.Text = Replace(Nome_Campo_Extra2.Text, "_", "")
    End Sub
    Private Sub Nome_Campo_Extra3_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Nome_Campo_Extra3.LostFocus
        Nome_Campo_Extra3.Text = Replace(Nome_Campo_Extra3.Text, "_", "")
    End Sub
#End Region

#Region "Pesquisa"

    ''' <summary>
    ''' This resets the messages on Pesquisa1, not on Pesquisa3. A message is cleared only when it
    ''' holds non-blank text.
    ''' </summary>
    Private Sub Pesquisa3_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles Pesquisa3.TextChanged
        If Not String.IsNullOrWhiteSpace(Pesquisa1.Mensagem_Atencao) Then
            Pesquisa1.Mensagem_Atencao = ""
        End If
        If Not String.IsNullOrWhiteSpace(Pesquisa1.Mensagem_Erro) Then
            Pesquisa1.Mensagem_Erro = ""
        End If
    End Sub
    ''' <summary>
    ''' Like the Pesquisa3 handler, this clears Pesquisa1's messages on each edit of Pesquisa2.
    ''' </summary>
    Private Sub Pesquisa2_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles Pesquisa2.TextChanged
        If Not String.IsNullOrWhiteSpace(Pesquisa1.Mensagem_Atencao) Then
            Pesquisa1.Mensagem_Atencao = ""
        End If
        If Not String.IsNullOrWhiteSpace(Pesquisa1.Mensagem_Erro) Then
            Pesquisa1.Mensagem_Erro = ""
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only unchecking clears the messages. No Checked handler here restores them when the box is
    ''' checked again.
    ''' </summary>
    Private Sub Extra1_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Extra1.Unchecked
        Nome_Campo_Extra1.Mensagem_Erro = ""
        Nome_Campo_Extra1.Mensagem_Atencao = ""
    End Sub
    Private Sub Extra2_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Extra2.Unchecked
        Nome_Campo_Extra2.Mensagem_Erro = ""
        Nome_Campo_Extra2.Mensagem_Atencao = ""
    End Sub
    Private Sub Extra3_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Extra3.Unchecked
        Nome_Campo_Extra3.Mensagem_Erro = ""
        Nome_Campo_Extra3.Mensagem_Atencao = ""
    End Sub


End Class
