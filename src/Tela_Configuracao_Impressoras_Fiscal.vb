' Cuts the inherited printer settings grid down to three rows. The constructor finds the row
' indexes of Row_Ticket_Outros, Row_NFCe and Row_Titulo, then removes every grid child placed in
' any other row.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes

Public Class Tela_Configuracao_Impressoras_Fiscal
    Inherits Tela_Configuracao_Impressoras

    Public Sub New()
        Dim Indices_Retirar_Fiscal As Integer() = {Me.Row_Ticket_Outros, Me.Row_NFCe, Me.Row_Titulo}.Select(Function(R As RowDefinition) Me.Grid_Configuracoes.RowDefinitions.IndexOf(R)).ToArray

        ' ToArray takes a snapshot first, so removing children inside the loop does not change the
        ' collection being walked; a child with no Grid.Row set counts as row 0.
        For Each Elemento As UIElement In Me.Grid_Configuracoes.Children.OfType(Of UIElement).ToArray
            If Not Indices_Retirar_Fiscal.Contains(Grid.GetRow(Elemento)) Then Me.Grid_Configuracoes.Children.Remove(Elemento)
        Next

    End Sub
End Class
