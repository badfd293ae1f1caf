'''<summary>
''' Interaction logic for UC_Classes_Impostos_Imposto_Servicos.xaml
'''</summary>
Partial Public Class UC_Classes_Impostos_Imposto_Servicos

    Private _Tela_Pai As TaxClassTaxesScreen
    Public Property Tela_Pai As TaxClassTaxesScreen
        Get
            Return _Tela_Pai
        End Get
        Set(value As TaxClassTaxesScreen)
            _Tela_Pai = value
            ' Copies the parent's controller when the parent is set. Setting Nothing throws on
            ' this line.
            _Controlador = _Tela_Pai.Controlador
        End Set
    End Property

    Private _Controlador As S9_Classes.Classe_Classe_Imposto

End Class
