' Provides a dispatch screen for entering serials and lots, with a search button that opens an
' outbound-movement search over the same movement controller. Opening the search adds handlers to
' the new search screen. On load, this screen grows to a minimum size derived from the search
' screen's padding. On unload, it shrinks back to the root container's minimums. The search screen
' specializes the generic movement search for outbound movements by changing its title,
' operation-type grid and filter defaults.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' The constraints tie the line type, line controller, movement controller and operation controller
''' together, so the movement controller handed to the search screen works on the same line types as
''' this screen.
''' </summary>
Public Class Tela_Expedicao_Lancamento_Series_Lotes(Of Tipo_Linha As Movimento_Item,
                                                       Tipo_Controlador_Linha As Classe_Movimento_Item(Of Tipo_Linha),
                                                       Tipo_Controlador_Movimento As {Classe_Movimento(Of Tipo_Linha, Tipo_Controlador_Linha), New},
                                                       Tipo_Controlador_Operacao As {Classe_Operacoes_Movimento, New})
    Inherits Tela_Expedicao_Lancamento_Series_Lotes

    Protected WithEvents _Controlador_Movimento As Tipo_Controlador_Movimento

    Public ReadOnly Property Controlador_Movimento As Tipo_Controlador_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        ' Builds the search over the current movement controller and shows it over the root
        ' container, with this screen passed as the area to disable.
        Dim _Tela_Busca As MovementSearchScreen = New Tela_Movimento_Expedicao_Busca(Of Tipo_Controlador_Movimento)(Controlador_Movimento, Tela_Raiz, Tela_Em_Si, True)
        Modulo_Animacoes.Exibir_Tela(_Tela_Busca, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' Finds the shown search screen among the root's children by exact type, so a subclass of
        ' that search screen would not match; when none is found, no resize handlers are attached.
        Dim _Tela As Tela_Movimento_Expedicao_Busca(Of Tipo_Controlador_Movimento) = (From telas As UIElement In Tela_Raiz.Children
                                                                                       Where telas.GetType() = GetType(Tela_Movimento_Expedicao_Busca(Of Tipo_Controlador_Movimento))
                                                                                       Select telas).FirstOrDefault()
        If _Tela IsNot Nothing Then
            With _Tela
                Dim _Janela As Window = Janela_Responsavel
                Dim _Tela_Atual As FrameworkElement = Me

                Dim Height_Minimo As Decimal
                Dim Width_Minimo As Decimal

                ' The minimum size is the fixed content size plus the search screen's vertical and
                ' horizontal padding. For example, with 10 on every side this gives 820 by 994.
                Height_Minimo = 800 + (.Padding.Top + .Padding.Bottom)
                Width_Minimo = 974 + (.Padding.Right + .Padding.Left)

                ' When the search closes, this screen animates back to the root's minimum height
                ' and width. The final values are assigned in the completion callbacks so they
                ' stay fixed after the animations end.
                AddHandler .Unloaded,
                    Sub()
                        Modulo_Animacoes.Animar_Altura(_Tela_Atual, CInt(_Tela_Atual.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, (Sub() _Tela_Atual.Height = Tela_Raiz.MinHeight), True)
                        Modulo_Animacoes.Animar_Largura(_Tela_Atual, CInt(_Tela_Atual.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, (Sub() _Tela_Atual.Width = Tela_Raiz.MinWidth), True)
                    End Sub

                ' When the search appears, this screen animates up to the computed minimum size.
                ' The host window's width is set when the height animation completes, and its
                ' height when the width animation completes.
                AddHandler .Loaded,
                    Sub()
                        Modulo_Animacoes.Animar_Altura(_Tela_Atual, CInt(_Tela_Atual.ActualHeight), CInt(Height_Minimo), Nothing, 100, 0,
                                                       Sub()
                                                           _Tela_Atual.Height = CDbl(Height_Minimo)
                                                           ' The host window is resized only when it is a
                                                           ' JaltaRioJanela_Host. Any other window keeps its
                                                           ' size.
                                                           If TypeOf _Janela Is JaltaRioJanela_Host Then
                                                               _Janela.Width = CDbl(Width_Minimo)
                                                           End If
                                                       End Sub, False)
                        Modulo_Animacoes.Animar_Largura(_Tela_Atual, CInt(_Tela_Atual.ActualWidth), CInt(Width_Minimo), Nothing, 100, 0,
                                                        Sub()
                                                            _Tela_Atual.Width = CDbl(Width_Minimo)
                                                            If TypeOf _Janela Is JaltaRioJanela_Host Then
                                                                _Janela.Height = CDbl(Height_Minimo)
                                                            End If
                                                        End Sub, False)
                    End Sub
            End With
        End If
    End Sub

    Private Sub Datagrid_Resultados_SelectionChanged() Handles DataGrid_Resultados.SelectionChanged

    End Sub
End Class

Public Class Tela_Movimento_Expedicao_Busca(Of Tipo_Controlador_Movimento As Classe_Movimento)
    Inherits Tela_Movimento_Busca(Of Tipo_Controlador_Movimento)

    ''' <summary>
    ''' Passes all arguments to the base search, then sets the title.
    ''' </summary>
    Public Sub New(ByVal Controlador_Movimento As Classe_Movimento, ByVal Container_Busca As Grid, ByVal Container_Busca_Desabilitar As Grid, Permite_Checkout As Boolean)
        'a base da inicialização
        MyBase.New(Controlador_Movimento, Container_Busca, Container_Busca_Desabilitar, Permite_Checkout)

        'inicialização adicional
        _Titulo = "Saídas"
        ' The title is set after the base constructor has run, so the header text binding is
        ' refreshed to show it.
        Me.Cab_Nome.GetBindingExpression(TextBlock.TextProperty).UpdateTarget()

    End Sub

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        ' Uses the outbound variant of the operation-types grid from resources.
        Grid_Host_Tipo_Op.Children.Add(Me.FindResource("Grid_Tipos_Operacoes_Saida"))
    End Sub

    Protected Overrides Sub Prepara_Filtros_Cli_For()
        ' Each filter override first runs the base preparation and then sets its outbound-specific
        ' value on top of it: customer type for the client search, Saida for operations, and the
        ' vendor flag for the salesperson search.
        MyBase.Prepara_Filtros_Cli_For()
        _Tela_Busca_Cliente.Controlador.Controlador_Filtro.Tipo_Cliente = True
    End Sub

    Protected Overrides Sub Prepara_Filtros_Operacao()
        MyBase.Prepara_Filtros_Operacao()
        _Tela_Busca_Operacao.Controlador.Operacao = Enumerador.Tipos_Operacao.Saida

    End Sub

    Protected Overrides Sub Prepara_Filtros_Vendedor()
        MyBase.Prepara_Filtros_Vendedor()
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = True
    End Sub

End Class
