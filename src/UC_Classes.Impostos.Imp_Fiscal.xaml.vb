' Shows or hides the ICMS percentage panels of a tax-class screen when the product-type or
' service-type combo box selection changes. Each selection handler hides its own panel when
' nothing is selected. Otherwise it passes the selected item's configuration to Prepara_Interface,
' which picks the panel by the Servico flag and shows or hides it by Exibir_Percentual. The parent
' screen is assigned through Tela_Pai, which also caches that screen's Controlador.
Imports System.Windows.Controls
Imports System.Windows
Imports TXTextControl.DocumentServer.Tables
Imports JaltaRio_Funcoes
Imports System.IO.Path
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos.Enumeradores
Imports S9_Utilitarios_Dados.Utilitarios_Dados
Imports Xceed.Wpf.DataGrid
Imports S9_Recursos
Imports System.Windows.Media.Animation
Partial Public Class UC_Classes_Impostos_Imposto_Imp_Fiscal
#Region "Fields"
    Private _Tela_Pai As S9_Telas.TaxClassTaxesScreen
    ''' <summary>
    ''' Setting this also copies the screen's Controlador into _Controlador, so assigning Nothing
    ''' throws instead of clearing both.
    ''' </summary>
    Property Tela_Pai() As S9_Telas.TaxClassTaxesScreen
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As S9_Telas.TaxClassTaxesScreen)
            _Tela_Pai = value
            _Controlador = _Tela_Pai.Controlador
        End Set
    End Property
    Private _Controlador As S9_Classes.Classe_Classe_Imposto
#End Region 'Fields
    Private Sub ComboBox_Tipo_Produto_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Tipo_Produto.SelectionChanged
        ' A cleared selection hides the product panel and collapses it in the callback, without
        ' reading any configuration.
        If Me.ComboBox_Tipo_Produto.SelectedItem Is Nothing Then
            Grid_Perc_ICMS.Ocultar(100, 0, Sub() Grid_Perc_ICMS.Visibility = System.Windows.Visibility.Collapsed, True)
        Else
            ' CType throws if the selected item is not a Fonte_Dados_Imp_Fiscal.
            Prepara_Interface(CType(ComboBox_Tipo_Produto.SelectedItem, Fonte_Dados_Imp_Fiscal).Configuracao)
        End If
    End Sub
    Private Sub ComboBox_Tipo_Servico_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_Tipo_Servico.SelectionChanged
        If Me.ComboBox_Tipo_Servico.SelectedItem Is Nothing Then
            Grid_Perc_ICMS_Servico.Ocultar(100, 0, Sub() Grid_Perc_ICMS_Servico.Visibility = System.Windows.Visibility.Collapsed, True)
        Else
            ' True sends Prepara_Interface to the service panel instead of the product one.
            Prepara_Interface(CType(ComboBox_Tipo_Servico.SelectedItem, Fonte_Dados_Imp_Fiscal).Configuracao, True)
        End If
    End Sub
    ''' <summary>
    ''' Servico defaults to False, so callers that omit it act on Grid_Perc_ICMS.
    ''' </summary>
    Private Sub Prepara_Interface(ByVal Opcoes As Configuracoes_Tela_Imp_Fiscal, Optional ByVal Servico As Boolean = False)
        If Servico Then
            If Opcoes.Configuracao.Exibir_Percentual Then
                ' Visibility is set before Exibir so the panel is not collapsed while it is
                ' revealed, and Animar_Altura is then given 100.
                Grid_Perc_ICMS_Servico.Visibility = System.Windows.Visibility.Visible
                Grid_Perc_ICMS_Servico.Exibir(100, 0, Nothing, True)
                Grid_Perc_ICMS_Servico.Animar_Altura(Nothing, 100, Nothing, 200, 0, Nothing, True)
            Else
                ' Animar_Altura is given 0 first, and Visibility becomes Collapsed only in
                ' Ocultar's callback, so the panel keeps its place in layout until then.
                Grid_Perc_ICMS_Servico.Animar_Altura(Nothing, 0, Nothing, 200, 0, Nothing, True)
                Grid_Perc_ICMS_Servico.Ocultar(200, 0, Sub() Grid_Perc_ICMS_Servico.Visibility = System.Windows.Visibility.Collapsed, True)
            End If
        Else
            If Opcoes.Configuracao.Exibir_Percentual Then
                Grid_Perc_ICMS.Visibility = System.Windows.Visibility.Visible
                Grid_Perc_ICMS.Exibir(100, 0, Nothing, True)
                Grid_Perc_ICMS.Animar_Altura(Nothing, 100, Nothing, 200, 0, Nothing, True)
            Else
                Grid_Perc_ICMS.Animar_Altura(Nothing, 0, Nothing, 200, 0, Nothing, True)
                Grid_Perc_ICMS.Ocultar(200, 0, Sub() Grid_Perc_ICMS.Visibility = System.Windows.Visibility.Collapsed, True)
            End If
        End If
    End Sub
End Class
