Imports System.Windows
Imports JaltaRioControls
Imports S9_Classes

Public Class UC_Movimento_Busca_Filtro_Cabecalho_Saida
    Inherits UC_Movimento_Busca_Filtro_Cabecalho(Of Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)

    Private Ajuda_Entrada_NF_Importada As Ajuda_Entrada_Doc_Fiscal

    Public Sub New()

        Label_Cliente_Fornecedor.Text = "Cliente"
        Tipo_Modelo_Nota.Visibility = Visibility.Visible
        Container_Obs_Ref_Interna.Visibility = Visibility.Visible

    End Sub

    Protected Overrides Sub Prepara_Filtros_Cli_For()
        MyBase.Prepara_Filtros_Cli_For()
        ' This runs after the base setup, so the customer flag is applied on top of whatever the
        ' base configured.
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = True
    End Sub

    Private Sub B_Ajuda_Entrada_Doc_Fiscal_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Entrada_Doc_Fiscal.Click

        ' A new help popup is created only when none exists or the last one was closed.
        ' Otherwise a second click does nothing, so only one popup is open at a time.
        If Ajuda_Entrada_NF_Importada Is Nothing OrElse Ajuda_Entrada_NF_Importada.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Ajuda_Entrada_NF_Importada = New Ajuda_Entrada_Doc_Fiscal

            Ajuda_Entrada_NF_Importada.Mostrar(Me, B_Ajuda_Entrada_Doc_Fiscal, Nothing)

        End If
    End Sub

End Class
