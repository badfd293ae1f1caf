' Component list of the composition screen. It finds the enclosing
' Tela_Industria_Composicao_Produtos and drives that screen's controller to search, add and remove
' components. It keeps no state of its own, and every action goes through Tela_Pai.
Partial Public Class UC_Industria_Composicao_Produtos_Composicao

    Private ReadOnly Property Tela_Pai As Tela_Industria_Composicao_Produtos
        Get
            ' The visual tree is searched on each access, so this control must sit inside that
            ' screen when the handlers run.
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Industria_Composicao_Produtos)(Me, Nothing)
        End Get
    End Property

    Private Sub Busca_Materia_Prod_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Materia_Prod.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Componente.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Produtos - Busca", Busca_Materia_Prod, False, Busca_Materia_Prod.Text)
    End Sub

    ''' <summary>Adds the component typed with its quantity; a refusal is shown at its field.</summary>
    Private Sub B_Adicionar_Click() Handles B_Adicionar.Click
        Try
            ' Pushes the typed quantity into its bound source before adding, because the binding
            ' may not have updated yet when the button is clicked.
            Quantidade.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty)?.UpdateSource()
            Tela_Pai.Controlador.Adicionar_Componente()
            Busca_Materia_Prod.Focus()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Busca_Materia_Prod)
        End Try
    End Sub

    Private Sub B_Remover_Click() Handles B_Remover.Click
        ' No selection, or an item of another type, passes Nothing to the controller.
        Tela_Pai.Controlador.Remover_Componente(TryCast(DataGrid_Componentes.SelectedItem, S9_Classes.Componente_Composicao))
    End Sub

End Class
