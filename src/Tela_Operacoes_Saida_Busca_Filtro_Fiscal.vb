' Limits the outbound-operation filter to five sale-related operation types. The remaining type
' checkboxes are collapsed, along with the reservation, VEF and sales-order grids.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes

Public Class Tela_Operacoes_Saida_Busca_Filtro_Fiscal
    Inherits Tela_Operacoes_Saida_Busca_Filtro

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        ' The base builds the checkboxes first; the loop that follows depends on them already
        ' being in Stack_Tipos.
        MyBase.Inicializa_Grid_Tipos_Operacoes()

        For Each Checkbox As Object In Arvore_Logica.Localiza_Logical_Child(Of StackPanel)(Me.Stack_Tipos, Nothing).Children
            If TypeOf Checkbox Is JaltaRioControls.JaltaRioCheckBox Then
                Dim Tipo_Operacao As JaltaRioControls.JaltaRioCheckBox = Checkbox

                Select Case CType(Tipo_Operacao, Control).Name
                    ' Names must match exactly. For example, a checkbox named
                    ' Tipo_Operacao_Orcamento is not listed, so it is collapsed.
                    Case "Tipo_Operacao_Venda", "Tipo_Operacao_Pre_Venda", "Tipo_Operacao_DAV", "Tipo_Operacao_DAV_OS", "Tipo_Operacao_Venda_Produtos_Consignados"
                        Tipo_Operacao.Visibility = Visibility.Visible
                    Case Else
                        Tipo_Operacao.Visibility = Visibility.Collapsed
                End Select
            End If
        Next

        ' These grids are hidden unconditionally after the checkbox pass.
        Me.Grid_Reserva.Visibility = Visibility.Collapsed
        Me.Grid_VEF.Visibility = Visibility.Collapsed
        Me.Grid_Pedido_Venda.Visibility = Visibility.Collapsed

    End Sub

End Class
