' Button control that marks the to-do items selected in the parent search screen's list as
' concluded. On the first click the parent screen is found from this control and cached. With
' nothing selected it shows a warning dialog and stops. Otherwise it passes the whole selection to
' the parent's controller, showing any exception message in a dialog.
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Windows

Public Class UC_A_Fazer_Botao_Concluido
    ''' <summary>
    ''' Parent screen cache, filled on the first click and reused afterwards.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, A_Fazer, A_Fazer_Pesquisa_Detalhe, Classe_A_Fazer, ControleEdicaoLocal)

    Private Sub B_Concluido_Click(sender As Object, e As RoutedEventArgs) Handles B_Concluido.Click
        ' Unlike the filter panel, this lookup uses the logical-tree helper rather than the
        ' visual-tree one.
        If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Logica.Localiza_Logical_Parent(Of Tela_Busca_Simples(Of S9DbContext, A_Fazer, A_Fazer_Pesquisa_Detalhe, Classe_A_Fazer, ControleEdicaoLocal))(Me, Nothing)

        ' SelectedItem is Nothing only when no item is selected, so this one check guards the
        ' whole multi-item selection.
        If _Tela_Pai.ListBox_Busca.SelectedItem Is Nothing Then
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                         _Tela_Pai.Tela_Em_Si,
                         "Atenção",
                         "Selecione ao menos um item para alterar.",
                         Nothing,
                         Nothing,
                         False, "",
                         CInt(S9_Funcoes.Tamanhos_Dialogo_Modal.Dialogo_Media),
                         Nothing,
                         B_Concluido,
                         Nothing,
                         "",
                         TextAlignment.Center, False, True, False)

            Exit Sub
        End If


        Try
            ' Passes the full SelectedItems collection, so every selected item is concluded in a
            ' single controller call.
            _Tela_Pai.Controlador.Concluir_A_Fazer(_Tela_Pai.ListBox_Busca.SelectedItems)
        Catch ex As Exception
            ' Only the exception's own message is shown, with no extra explanatory text.
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                          _Tela_Pai.Tela_Em_Si,
                          "Atenção",
                          ex.Message,
                          Nothing,
                          Nothing,
                          False, "",
                          CInt(S9_Funcoes.Tamanhos_Dialogo_Modal.Dialogo_Media),
                          Nothing,
                          B_Concluido,
                          Nothing,
                          "",
                          TextAlignment.Center, False, True, False)


        End Try
    End Sub
End Class
