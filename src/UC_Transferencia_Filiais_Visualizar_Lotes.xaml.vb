' Displays one outgoing movement item line, set as the data context, inside the branch-transfer
' screen. Its only action hides it and returns focus to the parent's products tab.
Imports System.Windows

Public Class UC_Transferencia_Filiais_Visualizar_Lotes

#Region "Declaração de variáveis"

    Dim _Tela_Pai As Tela_Transferencia_Entre_Filiais

#End Region

#Region "Construtor"

    Public Sub New(Tela_Pai As Tela_Transferencia_Entre_Filiais, Linha_Movimento_Item As S9_Classes.Movimento_Item_Saida)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Tela_Pai = Tela_Pai
        ' XAML bindings resolve against the item passed in, so the caller chooses which line is
        ' shown.
        Me.DataContext = Linha_Movimento_Item '(CoLe00002107) (linha do Movimento_Item_Produto)

    End Sub

#End Region

#Region "Métodos públicos"


#End Region

#Region "Métodos privados"


#End Region

#Region "Eventos de formulário"

    Private Sub B_Voltar_Visualizar_Series_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar_Visualizar_Lotes.Click
        ' Hides over 300 ms before moving focus on.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, , , Sub() _Tela_Pai.Aba_Produtos.UserControl.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.[Next])))
    End Sub

#End Region

End Class
