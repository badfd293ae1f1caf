' Opens a search dialog when the magnifier button is clicked on any of the four filter fields:
' client, first seller, second seller and commissioned party. Each handler reaches the parent
' sales report screen through Tela_Pai. It then calls its own Selecionar detail on that screen's
' controller, passing the field and the field's current text. Because of this, the handlers need
' the control to sit inside a Tela_Rel_Vendas, or need Tela_Pai to be set first.
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

Public Class UC_Vendas_Avancado

#Region "PROPRIEDADES"

    ''' <summary>
    ''' Cached parent screen; it stays Nothing until the first read or an explicit assignment.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Vendas
    Public Property Tela_Pai() As Tela_Rel_Vendas
        Get
            'Se não estiver setado na mão
            If _Tela_Pai Is Nothing Then
                ' The lookup runs only while the field is Nothing, so a value set by hand is never
                ' replaced. If the lookup yields Nothing, the next read searches again.
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Vendas)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Vendas)
            _Tela_Pai = value
        End Set
    End Property

#End Region 'PROPRIEDADES

#Region "CLIENTE"

    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        With Tela_Pai
            ' The client and commissioned searches pass a filter that keeps only records whose
            ' Tipo is "C".
            .Controlador.Detalhe_Cliente.Selecionar(.Tela_Raiz, .Tela_Em_Si, "Clientes - Busca", Text_Cliente, Nothing, Text_Cliente.Text, Function(A) A.Tipo = "C", Nothing, Nothing, "", Nothing, Nothing, New System.Windows.Thickness(10, 10, 10, 10), Nothing, False, False, , Nothing, 0, False, True, True, "")
        End With
    End Sub

#End Region 'CLIENTE

#Region "VENDEDOR 1"

    Private Sub Text_Vendedor1_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor1.Clicou_Lupa
        With Tela_Pai
            ' Same call as the client search, but with no Tipo filter.
            .Controlador.Detalhe_Vendedor1.Selecionar(.Tela_Raiz, .Tela_Em_Si, "Vendedores - Busca", Text_Vendedor1, Nothing, Text_Vendedor1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New System.Windows.Thickness(10, 10, 10, 10), Nothing, False, False, , Nothing, 0, False, True, True, "")
        End With
    End Sub

#End Region 'VENDEDOR 1

#Region "VENDEDOR 2"

    Private Sub Text_Vendedor2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor2.Clicou_Lupa
        With Tela_Pai
            ' Differs from the first seller search only in the controller detail and the text
            ' field used.
            .Controlador.Detalhe_Vendedor2.Selecionar(.Tela_Raiz, .Tela_Em_Si, "Vendedores - Busca", Text_Vendedor2, Nothing, Text_Vendedor2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New System.Windows.Thickness(10, 10, 10, 10), Nothing, False, False, , Nothing, 0, False, True, True, "")
        End With
    End Sub

#End Region 'VENDEDOR 2

#Region "COMISSIONADO"

    Private Sub Text_Comissionado_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Comissionado.Clicou_Lupa
        With Tela_Pai
            ' Uses its own Detalhe_Comissionado but the same Tipo "C" filter as the client search.
            .Controlador.Detalhe_Comissionado.Selecionar(.Tela_Raiz, .Tela_Em_Si, "Comissionados - Busca", Text_Comissionado, Nothing, Text_Comissionado.Text, Function(A) A.Tipo = "C", Nothing, Nothing, "", Nothing, Nothing, New System.Windows.Thickness(10, 10, 10, 10), Nothing, False, False, , Nothing, 0, False, True, True, "")
        End With
    End Sub

#End Region 'COMISSIONADO

End Class
