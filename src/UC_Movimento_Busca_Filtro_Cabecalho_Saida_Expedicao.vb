''' <summary>
''' Adapts the header search filter to outgoing expedition movements. It labels the party field as
''' client and shows the fiscal model field and the notes/internal reference field. The client
''' search is limited to clients. A help button shows an Ajuda_Entrada_Doc_Fiscal popup anchored to
''' that button.
''' </summary>
Public Class UC_Movimento_Busca_Filtro_Cabecalho_Saida_Expedicao
    Inherits UC_Movimento_Busca_Filtro_Cabecalho(Of S9_Classes.Classe_Movimento_Saida_Tela_Saida_Expedicao, _
                                                    Tela_Movimento_Saida)

#Region "Atributos"
    ''' <summary>
    ''' Holds the last popup shown, so that a click while it is open does not create another one.
    ''' </summary>
    Private Popup_Ajuda As Ajuda_Entrada_Doc_Fiscal
#End Region

#Region "Construtores"
    Public Sub New()
        MyBase.New()

        Me.Label_Cliente_Fornecedor.Text = "Cliente"

        Me.Tipo_Modelo_Nota.Visibility = Windows.Visibility.Visible
        Me.Container_Obs_Ref_Interna.Visibility = Windows.Visibility.Visible
    End Sub
#End Region


#Region "Sub Rotinas"

    Protected Overrides Sub Prepara_Filtros_Cli_For()
        MyBase.Prepara_Filtros_Cli_For()

        Me._Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = True


    End Sub


    Private Sub B_Ajuda_Entrada_Doc_Fiscal_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Ajuda_Entrada_Doc_Fiscal.Click
        ' A new popup is built only when none exists yet or the previous one is closed.
        If Me.Popup_Ajuda Is Nothing OrElse Me.Popup_Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Me.Popup_Ajuda = New Ajuda_Entrada_Doc_Fiscal
            Me.Popup_Ajuda.Mostrar(Me, Me.B_Ajuda_Entrada_Doc_Fiscal, Nothing)
        End If
    End Sub

#End Region

End Class
