' Shows one outgoing movement item through data binding. Its back button hides this control and
' moves focus back into the parent transfer screen's products tab.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Recursos.Mensagens_Tela
Imports S9_Recursos.Recursos
Imports S9_Utilitarios_Dados.Utilitarios_Dados_Funcoes

Public Class UC_Transferencia_Entre_Filiais_Visualizar_Series

    Private _Tela_Pai As Tela_Transferencia_Entre_Filiais

    Public Sub New(Tela_Pai As Tela_Transferencia_Entre_Filiais, Linha_Movimento_Item As S9_Classes.Movimento_Item_Saida)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me._Tela_Pai = Tela_Pai
        ' Bindings in the XAML that set no source of their own read from this item.
        Me.DataContext = Linha_Movimento_Item

    End Sub

    Private Sub B_Voltar_Visualizar_Series_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar_Visualizar_Series.Click
        ' The lambda given to Ocultar_Tela moves keyboard focus to the next element inside the
        ' products tab's control.
        Ocultar_Tela(Me, 300, 0, True, Sub() Me._Tela_Pai.Aba_Produtos.UserControl.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)
    End Sub
End Class
