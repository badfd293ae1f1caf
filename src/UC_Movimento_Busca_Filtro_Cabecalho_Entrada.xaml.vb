''' <summary>
''' Adapts the header movement search filter to entry records with supplier labelling, a visible
''' order field, a party lookup that admits suppliers and a help popup on demand.
''' </summary>
Public Class UC_Movimento_Busca_Filtro_Cabecalho_Entrada
    Inherits UC_Movimento_Busca_Filtro_Cabecalho(Of S9_Classes.Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)

#Region "Construtor"
    Sub New()
        MyBase.New()
        Label_Cliente_Fornecedor.Text = "Fornecedor"
        Texto_Pedido.Visibility = System.Windows.Visibility.Visible
        Campo_Pedido.Visibility = System.Windows.Visibility.Visible
    End Sub
#End Region

#Region "Filtros"
    Protected Overrides Sub Prepara_Filtros_Cli_For()
        MyBase.Prepara_Filtros_Cli_For()
        ' Properties are not cleared here, so any type flags the base set are kept alongside
        ' Tipo_Fornecedor.
        Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Fornecedor = True
    End Sub
#End Region

#Region "Ajuda"
    Dim Ajuda_Entrada_Doc_Fiscal As Ajuda_Entrada_Doc_Fiscal_Entrada

    Private Sub B_Ajuda_Entrada_Doc_Fiscal_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Ajuda_Entrada_Doc_Fiscal.Click
        ' A new popup is made only when none exists or the last one was closed, so clicks while it
        ' is open do nothing.
        If Ajuda_Entrada_Doc_Fiscal Is Nothing OrElse Ajuda_Entrada_Doc_Fiscal.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Entrada_Doc_Fiscal = New Ajuda_Entrada_Doc_Fiscal_Entrada
            Ajuda_Entrada_Doc_Fiscal.Mostrar(Me, Me.B_Ajuda_Entrada_Doc_Fiscal)
        End If
    End Sub
#End Region

End Class
