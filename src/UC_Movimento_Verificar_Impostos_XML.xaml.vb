' Lists the items of an imported XML movement in a grid and binds the selected item to a detail
' area for checking its taxes. The parent import screen is found by walking up the visual tree,
' and each selection uses it to choose whether the ICMS tab offers CSOSN or CST codes. When the
' control loads, it re-runs the selection handler so that an item already selected gets bound.
Imports System.ComponentModel
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes.Arvore_Visual

Public Class VerificarImpostosXml

    Public Event Confirmou()
    ''' <summary>
    ''' This is looked up again on every read and is Nothing when the control is not hosted inside
    ''' that screen.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As ImportarXmlProdutoGeralControl
        Get
            Return Localiza_Visual_Parent(Of ImportarXmlProdutoGeralControl)(Me, Nothing)
        End Get
    End Property

    Public ReadOnly Property ES_Tabela_Nota_Selecionada As ES_Tabela_Nota
        Get
            ' Each read builds a new instance from the parent's controller, so it fails if there
            ' is no parent.
            Return New ES_Tabela_Nota(Tela_Pai.Controlador_Movimento)
        End Get
    End Property

    ''' <summary>The PIS/COFINS situations the PIS/COFINS tab offers (those of the tax class register).</summary>
    Public ReadOnly Property Fonte_Dados_PIS_COFINS As List(Of Fonte_Dados_PIS_COFINS)
        Get
            Return Classe_Fonte_Dados_Basica(Of Fonte_Dados_PIS_COFINS).Instancia.Lista
        End Get
    End Property

    Private _Item_Selecionado As Movimento_Item
    Public ReadOnly Property Item_Selecionado As Movimento_Item
        Get
            Return _Item_Selecionado
        End Get
    End Property

#Region "Eventos de Execução"
    Public Event Fechou_Tela()

    Private Sub Datagrid_Itens_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Datagrid_Itens.SelectionChanged
        ' Both guards leave the detail area bound to the previous item.
        If Datagrid_Itens.SelectedItem Is Nothing Then Return
        If Tela_Pai Is Nothing Then Return

        _Item_Selecionado = Datagrid_Itens.SelectedItem

        'inicializa lista de DI
        _Item_Selecionado.Inicializa_DI()

        Dim Natureza_CFOP_Importacao_Direta As Boolean = False
        ' The cast assumes the ICMS tab hosts this user control, and it throws otherwise.
        With CType(Aba_ICMS.UserControl, UC_Movimento_Verificar_Impostos_XML_ICMS)
            If Tela_Pai.Usa_CSOSN Then
                .ComboBox_CST_ICMS.ItemsSource = Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CSOSN).Instancia.Lista
                .TextBlock_CST_CSOSN_ICMS.Text = "CSOSN"
            Else
                .ComboBox_CST_ICMS.ItemsSource = Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CST).Instancia.Lista
                .TextBlock_CST_CSOSN_ICMS.Text = "CST"
            End If
        End With
        ''''update DataContexto 
        Grid_Host.DataContext = Item_Selecionado
    End Sub

#End Region

    Private Sub UC_Movimento_Verificar_Impostos_XML_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Passing Nothing is harmless because the handler ignores both arguments and acts only
        ' when the grid already has a selection.
        Datagrid_Itens_SelectionChanged(Nothing, Nothing)
    End Sub

End Class
