Partial Class UC_Classes_Impostos_Imposto_ICMS_Formula_Subst
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Cab_Nome As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Grid_Conteudo As Global.System.Windows.Controls.Grid

    Friend WithEvents B_Ok As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Cancelar As Global.JaltaRioControls.JaltaRioButton

End Class
