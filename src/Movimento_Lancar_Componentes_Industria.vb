' Serves as the launch screen's bound data context: it builds a product-detail helper around the
' screen's search box and forwards component loading to a
' Classe_Movimento_Lancar_Componentes_Industria made from the movement controller.
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Dados
Imports S9_Funcoes
Imports S9_Recursos
Imports System.Windows.Controls


Partial Public Class ComponentLaunchScreen

    Public Class Movimento_Lancar_Componentes_Industria
        Inherits JaltaRio_Classe_Dados.BindableBase
        Private ReadOnly _Controlador As Classe_Movimento_Lancar_Componentes_Industria

#Region "Constructors"
        Public Sub New(ByVal Busca_Produto As JaltaRioControls.JaltaRioTextBox, ByVal Controlador_Movimento As Classe_Movimento)
            _Controlador = New Classe_Movimento_Lancar_Componentes_Industria(Controlador_Movimento)
            ' The helper is tied to the search textbox and given the style resource names it uses.
            Detalhe_Produto = New Detalhe_Prod_Serv(Busca_Produto, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", True, False)
        End Sub
#End Region

#Region "Produto_Grade_Cor_Tam"
        Private WithEvents _Detalhe_Produto As Detalhe_Prod_Serv
        Public Property Detalhe_Produto() As Detalhe_Prod_Serv
            Get
                Return _Detalhe_Produto
            End Get
            Private Set(value As Detalhe_Prod_Serv)
                _Detalhe_Produto = value
                ' Raises the change notice so bindings on Detalhe_Produto refresh when it is
                ' assigned.
                Envia_Propriedade_Alterada("Detalhe_Produto")
            End Set
        End Property
#End Region

        Public Async Function Carregar_Componentes_Produto_Composto(ByVal Quantidade As Decimal) As Task(Of Dictionary(Of Movimento_Item, Exception))
            ' Loads components for the product line currently selected in the helper at the given
            ' quantity, returning a dictionary that pairs movement items with exceptions.
            Return Await _Controlador.Carregar_Componentes_Produto_Composto(Detalhe_Produto.Linha_Detalhe, Quantidade)
        End Function
    End Class
End Class
