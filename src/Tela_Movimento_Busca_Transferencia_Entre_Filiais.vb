' Sets up the generic movement search screen for transfers between branches. It passes the
' controller and both grids to the base constructor, hides the product/service grid and template
' menu, uses a transfer-specific list template and title, and skips operation-type grid setup.
Imports System.Windows.Controls
Imports S9_Classes

Public Class Tela_Movimento_Busca_Transferencia_Entre_Filiais
    Inherits Tela_Movimento_Busca(Of Classe_Saida_Tela_Transferencia)

    Sub New(ByVal Controlador_Transferencia As Classe_Saida_Tela_Transferencia,
            ByVal Container_Busca As Grid, ByVal Container_Desabilitar As Grid)
        MyBase.New(Controlador_Transferencia, Container_Busca, Container_Desabilitar, False)

        Exibe_Grade_Prod_Serv = False

        Lista_Busca.ItemTemplate = Me.FindResource("Busca_Simples_Transferencia_Filiais")

        Menu_Templates.Visibility = Windows.Visibility.Collapsed

        _Titulo = "Transferências entre Filiais"

        ' The title changes after the base constructor, so the header binding is refreshed by hand
        ' to show it.
        Cab_Nome.GetBindingExpression(TextBlock.TextProperty).UpdateTarget()

    End Sub

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        'Não faz nada
    End Sub
End Class
