' Item detail panel of a complementary NF-e. A grid of items drives the tax tabs, whose user
' controls are reached through typed properties. Picking a row stores it as Item_Selecionado,
' chooses the CSOSN or CST code list for the ICMS tab, and then binds Grid_Host to the item.
#Region "Imports"

Imports S9_Funcoes
Imports S9_Classes
Imports JaltaRio_Funcoes

#End Region

Public Class UC_NFe_Complementar_Detalhes

#Region "Propriedades"

    Public ReadOnly Property Tela_Pai() As Tela_NFe_Complementar
        Get
            ' Searched up the visual tree on every read rather than stored, so the result depends
            ' on where this control is placed.
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_NFe_Complementar)(Me, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Holds the last non-null grid selection and keeps its value when the selection is cleared.
    ''' </summary>
    Private _Item_Selecionado As Movimento_Item
    Public ReadOnly Property Item_Selecionado() As Movimento_Item
        Get
            Return _Item_Selecionado
        End Get
    End Property


    Public ReadOnly Property UC_Prod_Serv() As UC_NFe_Complementar_Detalhes_Prod_Serv
        Get
            ' CType throws InvalidCastException if the tab hosts a different control type, and
            ' each of the tab properties below follows the same rule.
            Return CType(Aba_Prod_Serv.UserControl, UC_NFe_Complementar_Detalhes_Prod_Serv)
        End Get
    End Property


    Public ReadOnly Property UC_ICMS() As UC_NFe_Complementar_Detalhes_ICMS
        Get
            Return CType(Aba_ICMS.UserControl, UC_NFe_Complementar_Detalhes_ICMS)
        End Get
    End Property

    Public ReadOnly Property UC_IPI() As UC_NFe_Complementar_Detalhes_IPI
        Get
            Return CType(Aba_IPI.UserControl, UC_NFe_Complementar_Detalhes_IPI)
        End Get
    End Property

    Public ReadOnly Property UC_PIS_COFINS() As UC_NFe_Complementar_Detalhes_PIS_COFINS
        Get
            Return CType(Aba_PIS_COFINS.UserControl, UC_NFe_Complementar_Detalhes_PIS_COFINS)
        End Get
    End Property

    Public ReadOnly Property UC_Outros() As UC_NFe_Complementar_Detalhes_Outros
        Get
            Return CType(Aba_Outros.UserControl, UC_NFe_Complementar_Detalhes_Outros)
        End Get
    End Property

    Public ReadOnly Property UC_Importacao() As UC_NFe_Complementar_Detalhes_Imposto_Importacao
        Get
            Return CType(Aba_Importacao.UserControl, UC_NFe_Complementar_Detalhes_Imposto_Importacao)
        End Get
    End Property

#End Region

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub Datagrid_Itens_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Datagrid_Itens.SelectionChanged

        If Datagrid_Itens.SelectedItem Is Nothing Then Exit Sub

        _Item_Selecionado = Datagrid_Itens.SelectedItem

        Dim Tem_CST = False

        ' Compared as text: a match needs the item's code to equal some CSOSN entry's
        ' Codigo.ToString(), and otherwise the CST list is used.
        Tem_CST = Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CSOSN).Instancia.Lista.Any(Function(F) F.Codigo.ToString() = _Item_Selecionado.Linha_Banco_Dados.ICMS_CST_CSOSN)

        With UC_ICMS

            If Tem_CST Then
                .ComboBox_CST_ICMS.ItemsSource = Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CSOSN).Instancia.Lista
                .TextBlock_CST_CSOSN_ICMS.Text = "CSOSN"
            Else
                .ComboBox_CST_ICMS.ItemsSource = Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CST).Instancia.Lista
                .TextBlock_CST_CSOSN_ICMS.Text = "CST"
            End If

        End With

        ' Bound after the ICMS list is chosen, so the tabs under Grid_Host see the new item with
        ' the matching code list already in place.
        Me.Grid_Host.DataContext = Me.Item_Selecionado

    End Sub

End Class
