' Shows the stored observation text of a product or service chosen in an advanced search, and
' hands keyboard focus back to the search results when closed. The constructor keeps the parent
' screen and reads the text from the database once. The close handler then walks that parent's own
' parent to find which result list to refocus. Escape takes the same close path as the back
' button, which gets focus on load.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Public Class UC_Prod_Serv_Observacoes

#Region "Propriedades"

    ''' <summary>
    ''' Set by the constructor; the close callback reaches the result grid and list through this
    ''' object's own Tela_Pai.
    ''' </summary>
    Public Property Tela_Pai As UC_ProdServ_Busca_Avancada_Botoes_Adicionais

#End Region

#Region "Construtora"

    Public Sub New(Prod_Serv As Linha_Pesquisa_Avancada_Prod_Serv, Tela_Busca As UC_ProdServ_Busca_Avancada_Botoes_Adicionais)

        InitializeComponent()


        Me._Tela_Pai = Tela_Busca

        ' The context is disposed as soon as the single read ends.
        Using S9 = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

            ' The row is matched on Ordem; with no match FirstOrDefault yields Nothing.
            Dim Observacao = (From ProdServ In S9.Set(Of Prod_Serv) Where ProdServ.Ordem = Prod_Serv.Linha_Banco_Dados.Ordem Select Obs = ProdServ.Observacao).FirstOrDefault()
            Texto_Observacao.Text = Observacao
        End Using

    End Sub

#End Region

#Region "Eventos"


    Private Sub UC_Prod_Serv_Observacoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled here, not just Escape.
        e.Handled = True

        If e.Key = Key.Escape Then
            ' A disabled back button means Escape does nothing.
            If B_Voltar.IsEnabled Then B_Voltar_Click()
        End If

    End Sub

    Private Sub UC_Prod_Serv_Observacoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Keyboard input lands on the control at once, so Escape works straight away.
        B_Voltar.Focus()

    End Sub

#End Region

#Region "Botões Acao"

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' The focus change is passed as a callback to the hiding routine.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            ' The grid wins when it exists and is visible;
                                                            ' otherwise the list box is used.
                                                            If Tela_Pai.Tela_Pai.DataGrid_Busca IsNot Nothing AndAlso Tela_Pai.Tela_Pai.DataGrid_Busca.Visibility = Windows.Visibility.Visible Then

                                                                Dim item = Tela_Pai.Tela_Pai.DataGrid_Busca.ItemContainerGenerator.ContainerFromItem(Tela_Pai.Tela_Pai.DataGrid_Busca.SelectedItem)
                                                                DirectCast(item, FrameworkElement).Focus()
                                                            Else

                                                                Dim item = Tela_Pai.Tela_Pai.ListBox_Busca.ItemContainerGenerator.ContainerFromItem(Tela_Pai.Tela_Pai.ListBox_Busca.SelectedItem)
                                                                DirectCast(item, ListBoxItem).Focus()

                                                            End If
                                                        End Sub)

    End Sub

#End Region

End Class
