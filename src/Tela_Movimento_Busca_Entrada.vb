' Specializes the generic movement search screen for entries. It sets the title, adds the entry
' operation-type grid, and narrows the partner, operation and salesperson searches. Each Prepara
' override calls the base first and then sets its restriction, so the base setup cannot overwrite
' it.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Ambiente
Imports System.Data.Linq.SqlClient

Public Class Tela_Movimento_Busca_Entrada
    Inherits Tela_Movimento_Busca(Of Classe_Movimento_Entrada_Tela_Entrada)

    Sub New(Controlador_Movimento As Classe_Movimento, Container_Busca As Grid, Container_Busca_Desabilitar As Grid, Permite_Checkout As Boolean)

        MyBase.New(Controlador_Movimento, Container_Busca, Container_Busca_Desabilitar, Permite_Checkout)

        _Titulo = "Entradas"
        ' _Titulo is a field that sends no change notice, so the title binding is refreshed by
        ' hand.
        Cab_Nome.GetBindingExpression(TextBlock.TextProperty).UpdateTarget()

    End Sub

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        Grid_Host_Tipo_Op.Children.Add(DirectCast(FindResource("Grid_Tipos_Operacao_Entrada"), UIElement))
    End Sub

    Protected Overrides Sub Prepara_Filtros_Cli_For()
        MyBase.Prepara_Filtros_Cli_For()
        ' Limits the partner search to suppliers.
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Fornecedor = True
    End Sub

    Protected Overrides Sub Prepara_Filtros_Operacao()
        MyBase.Prepara_Filtros_Operacao()
        ' The cast fails at run time if the operation controller is of another type.
        DirectCast(_Tela_Busca_Operacao.Controlador, Classe_Operacoes_Movimento).Operacao = Enumerador.Tipos_Operacao.Entrada
    End Sub

    Protected Overrides Sub Prepara_Filtros_Vendedor()
        MyBase.Prepara_Filtros_Vendedor()
        ' Restricts the salesperson search to records flagged as salespeople.
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True
    End Sub

End Class
