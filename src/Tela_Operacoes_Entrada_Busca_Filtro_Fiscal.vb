' Limits the inbound-operation filter to three operation types. After the base builds the type
' checkboxes, only those named Compra, Ajuste and Devolucao stay visible, and the manual grid is
' hidden.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes

Public Class Tela_Operacoes_Entrada_Busca_Filtro_Fiscal
    Inherits Tela_Operacoes_Entrada_Busca_Filtro

    Protected Overrides Sub Inicializa_Grid_Tipos_Operacoes()
        ' The base call must come first, because the checkboxes searched below are only there once
        ' it has built them.
        MyBase.Inicializa_Grid_Tipos_Operacoes()

        For Each Checkbox As Object In Arvore_Logica.Localiza_Logical_Child(Of StackPanel)(Me.Stack_Operacoes, Nothing).Children
            ' Children that are not JaltaRioCheckBox are left untouched.
            If TypeOf Checkbox Is JaltaRioControls.JaltaRioCheckBox Then
                Dim Tipo_Operacao As JaltaRioControls.JaltaRioCheckBox = Checkbox

                Select Case CType(Tipo_Operacao, Control).Name
                    ' Matching is on the control's Name, so renaming one of these checkboxes in
                    ' the base layout would hide it here.
                    Case "Compra", "Ajuste", "Devolucao"
                        Tipo_Operacao.Visibility = Visibility.Visible
                    Case Else
                        Tipo_Operacao.Visibility = Visibility.Collapsed
                End Select
            End If
        Next

        Grid_Manual.Visibility = Visibility.Collapsed
    End Sub

End Class
