' Adapts the inherited movement search control for the simplified exchange screen. It limits the
' customer/supplier filter to customers and hides the product/service grid once loaded. It also
' warns the user when a finished search leaves the movement list without records.
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes

Public Class UC_Movimento_Busca_Troca_Simplificada

    Inherits MovementSearchControl

    Public Sub New(ByVal Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida, ByVal Container_Busca As Grid, ByVal Container_Desabilitar_Busca As Grid)
        MyBase.New(Controlador_Movimento, Container_Busca, Container_Desabilitar_Busca)
    End Sub

    Protected Overrides Sub Prepara_Filtros_Cli_For()
        MyBase.Prepara_Filtros_Cli_For()
        ' Set after the base preparation runs, so the inherited filter setup cannot overwrite the
        ' customer-only flag.
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = True
    End Sub

    Private Sub UC_Movimento_Busca_Troca_Simplificada_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Grid_Prod_Serv.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub UC_Movimento_Busca_Troca_Simplificada_Ocultar_Concluido_Busca() Handles Me.Ocultar_Concluido_Busca
        If Not Controlador_Movimento.Lista_Tem_Registros Then Call Dialogo_Modal.Mostrar("Atenção", "Não foram encontrados registros.")
    End Sub
End Class
