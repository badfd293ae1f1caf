Partial Class UC_Classes_Impostos_Imposto_Imp_Fiscal
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents MoveTransform As Global.System.Windows.Media.TranslateTransform

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Grid_Tipo_Produto As Global.System.Windows.Controls.Grid

    Friend WithEvents Tipo_Produto As Global.System.Windows.Controls.Grid

    Friend WithEvents ComboBox_Tipo_Produto As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Grid_Perc_ICMS As Global.System.Windows.Controls.Grid

    Friend WithEvents Perc_ICMS As Global.JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents Tela_Desabilitada_Imp_Fiscal_Prod As S9_Telas.DisabledScreen

    Friend WithEvents Grid_Tipo_Servico As Global.System.Windows.Controls.Grid

    Friend WithEvents Tipo_Servico As Global.System.Windows.Controls.Grid

    Friend WithEvents ComboBox_Tipo_Servico As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Grid_Perc_ICMS_Servico As Global.System.Windows.Controls.Grid

    Friend WithEvents Perc_ICMS_Servico As Global.JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents Tela_Desabilitada_Imp_Fiscal_Servico As S9_Telas.DisabledScreen
End Class
