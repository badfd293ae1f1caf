' Code-behind for a consignment settings user control, plus a small bindable data class. The
' control finds its enclosing ConsignmentSettingsScreen in the visual tree on first request and
' keeps it. It exposes its DataContext as the settings controller. Its handlers hide two warning
' borders as soon as the user checks or unchecks any of the related option boxes. The
' Consignacao_Itens_SerieDetalhe class holds a sequence number and a serial string in plain
' backing fields.
Imports System.Windows
Imports S9_Classes
Imports JaltaRio_Funcoes.Arvore_Visual

Public Class UC_Consignacao_Configuracoes_Opcoes

    Private _Tela_Pai As ConsignmentSettingsScreen
    Public ReadOnly Property Tela_Pai As ConsignmentSettingsScreen
        Get
            ' The search runs only while the cached field is Nothing, so a failed lookup is
            ' repeated on every later read until a parent is found.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Visual_Parent(Of ConsignmentSettingsScreen)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property

    Public ReadOnly Property Controlador_Configuracoes As Classe_Consignacao_Configuracoes
        Get
            ' DataContext is typed Object, so this relies on an implicit conversion; a DataContext
            ' of another type throws an invalid cast exception here, while a Nothing DataContext
            ' returns Nothing.
            Return DataContext
        End Get
    End Property

    Private Sub Check_Acerto_Checked(sender As Object, e As RoutedEventArgs) Handles Check_Acerto.Unchecked,
                                                                                     Check_Saldo.Checked,
                                                                                     Check_Acerto.Checked,
                                                                                     Check_Devolucao.Checked,
                                                                                     Check_Saldo.Unchecked,
                                                                                     Check_Devolucao.Unchecked

        ' Any check or uncheck of the three options hides the warning; nothing in this class makes
        ' it visible again.
        Borda_Aviso_Opcoes_Permitidas.Visibility = System.Windows.Visibility.Collapsed

    End Sub

    Private Sub Check_Leito_Dev_Saldoo_Checked(sender As Object, e As RoutedEventArgs) Handles Check_Leito_Dev_Saldo.Checked,
                                                                                               Check_Leito_Dev_Venda.Checked,
                                                                                               Check_Leito_Saldo_Dev.Checked,
                                                                                               Check_Leito_Saldo_Venda.Checked,
                                                                                               Check_Leito_Venda_Dev.Checked,
                                                                                               Check_Leito_Venda_Saldo.Checked,
                                                                                               Check_Leito_Dev_Saldo.Unchecked,
                                                                                               Check_Leito_Dev_Venda.Unchecked,
                                                                                               Check_Leito_Saldo_Dev.Unchecked,
                                                                                               Check_Leito_Saldo_Venda.Unchecked,
                                                                                               Check_Leito_Venda_Dev.Unchecked,
                                                                                               Check_Leito_Venda_Saldo.Unchecked
        ' Toggling any of the six ordering checkboxes hides the summary-settlement warning,
        ' whatever state the box ends in.
        Borda_Aviso_Opcoes_Permitidas_Para_Acerto_Resumido.Visibility = Visibility.Collapsed
    End Sub

End Class

Public Class Consignacao_Itens_SerieDetalhe
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private _Ordem_Prod_Serv_Serie As Int32

    Public Property Ordem_Prod_Serv_Serie As Int32
        Get
            Return _Ordem_Prod_Serv_Serie
        End Get
        Set(ByVal value As Int32)
            ' The setter only stores the value and raises no change notification, so bound views
            ' do not refresh when this property changes.
            _Ordem_Prod_Serv_Serie = value
        End Set
    End Property

    Private _Serie As String

    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(ByVal value As String)
            _Serie = value
        End Set
    End Property

End Class
