''' <summary>
''' Search screen variant that passes every constructor argument to its base, then refreshes the
''' Text binding target of Cab_Nome right away so the header shows the current source value. Its
''' Prepara_Filtros_Operacao override only calls the base version.
''' </summary>
Public Class Tela_Movimento_Busca_Saida_Fiscal
    Inherits Tela_Movimento_Busca_Saida

    Public Sub New(Controlador_Movimento As S9_Classes.Classe_Movimento, Container_Busca As System.Windows.Controls.Grid, Container_Busca_Desabilitar As System.Windows.Controls.Grid, Permite_Checkout As Boolean)

        MyBase.New(Controlador_Movimento, Container_Busca, Container_Busca_Desabilitar, Permite_Checkout)

        Cab_Nome.GetBindingExpression(System.Windows.Controls.TextBlock.TextProperty).UpdateTarget()

    End Sub

    Protected Overrides Sub Prepara_Filtros_Operacao()

        MyBase.Prepara_Filtros_Operacao()

    End Sub

End Class
