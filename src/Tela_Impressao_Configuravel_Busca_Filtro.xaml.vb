' Forwards every change of selected document type to the enclosing search screen. Each of the
' eight Checked handlers calls Cancela_Espera_7_Segundos, which calls Reseta_7_Segundos on that
' screen's Buscar. The screen is found by walking up the visual tree the first time Tela_Pai is
' read, then cached, unless it was assigned through the setter beforehand.
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Classes

Public Class Tela_Impressao_Configuravel_Busca_Filtro

#Region "Propriedades"
    ''' <summary>
    ''' Cache for the enclosing screen; it stays Nothing until a lookup finds one or the setter
    ''' assigns one.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Layout_Impressao, Layout_Impressao, Classe_Layout_Impressao, PrintLayoutScreen)

    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Layout_Impressao, Layout_Impressao, Classe_Layout_Impressao, PrintLayoutScreen)
        Get
            ' A failed lookup is not cached, so every read searches again until the control sits
            ' inside a matching parent.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Layout_Impressao, Layout_Impressao, Classe_Layout_Impressao, PrintLayoutScreen))(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Layout_Impressao, Layout_Impressao, Classe_Layout_Impressao, PrintLayoutScreen))
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region "Tipos de documento"

    ''' <summary>
    ''' All eight document-type handlers share this body, so any type checked has the same effect.
    ''' </summary>
    Private Sub Tipo_Boleto_Checked(sender As Object, e As RoutedEventArgs) Handles Tipo_Boleto.Checked
        Cancela_Espera_7_Segundos()
    End Sub

    Private Sub Tipo_Carne_Checked(sender As Object, e As RoutedEventArgs) Handles Tipo_Carne.Checked
        Cancela_Espera_7_Segundos()
    End Sub

    Private Sub Tipo_Etiqueta_Mala_Direta_Checked(sender As Object, e As RoutedEventArgs) Handles Tipo_Etiqueta_Mala_Direta.Checked
        Cancela_Espera_7_Segundos()
    End Sub

    Private Sub Tipo_Etiqueta_Produtos_Checked(sender As Object, e As RoutedEventArgs) Handles Tipo_Etiqueta_Produtos.Checked
        Cancela_Espera_7_Segundos()
    End Sub

    Private Sub Tipo_Nota_Checked(sender As Object, e As RoutedEventArgs) Handles Tipo_Nota.Checked
        Cancela_Espera_7_Segundos()
    End Sub

    Private Sub Tipo_Recibo_Checked(sender As Object, e As RoutedEventArgs) Handles Tipo_Recibo.Checked
        Cancela_Espera_7_Segundos()
    End Sub

    Private Sub Tipo_Ticket_Checked(sender As Object, e As RoutedEventArgs) Handles Tipo_Ticket.Checked
        Cancela_Espera_7_Segundos()
    End Sub

    Private Sub Tipo_Ticket_Os_Checked(sender As Object, e As RoutedEventArgs) Handles Tipo_Ticket_Os.Checked
        Cancela_Espera_7_Segundos()
    End Sub

    Public Sub Cancela_Espera_7_Segundos()
        ' Reads the property once, so at most one lookup runs per call.
        Dim tela_pai_real = Tela_Pai
        ' With no matching parent the call ends without doing anything, so no exception is raised.
        If tela_pai_real Is Nothing Then
            Exit Sub
        End If

        tela_pai_real.Buscar.Reseta_7_Segundos()
    End Sub

#End Region

End Class
