Partial Public Class UC_Classes_Impostos_Imposto_PIS
    Inherits System.Windows.Controls.UserControl

    '''<summary>
    '''MoveTransform Name Field
    '''</summary>
    Friend WithEvents MoveTransform As System.Windows.Media.TranslateTransform

    '''<summary>
    '''Tela_em_Si Name Field
    '''</summary>
    Friend WithEvents Tela_em_Si As System.Windows.Controls.Grid

    '''<summary>
    '''Texto_Ajuda Name Field
    '''</summary>
    Friend WithEvents Texto_Ajuda As System.Windows.Controls.StackPanel

    '''<summary>
    '''ComboBox_CST_PIS Name Field
    '''</summary>
    Friend WithEvents ComboBox_CST_PIS As JaltaRioControls.JaltaRioComboBox

    '''<summary>
    '''Grid_PIS_Normal Name Field
    '''</summary>
    Friend WithEvents Grid_PIS_Normal As System.Windows.Controls.Grid

    '''<summary>
    '''Calcula_PIS_Normal Name Field
    '''</summary>
    Friend WithEvents Calcula_PIS_Normal As JaltaRioControls.JaltaRioCheckBox

    '''<summary>
    '''PIS_Normal_Conteudo Name Field
    '''</summary>
    Friend WithEvents PIS_Normal_Conteudo As System.Windows.Controls.ScrollViewer

    '''<summary>
    '''Base_Calculo_Normal Name Field
    '''</summary>
    Friend WithEvents Base_Calculo_Normal As System.Windows.Controls.Grid

    '''<summary>
    '''Base_Norm_Soma_Frete Name Field
    '''</summary>
    Friend WithEvents Base_Norm_Soma_Frete As JaltaRioControls.JaltaRioCheckBox

    '''<summary>
    '''Base_Norm_Soma_Desp_Acess Name Field
    '''</summary>
    Friend WithEvents Base_Norm_Soma_Desp_Acess As JaltaRioControls.JaltaRioCheckBox

    '''<summary>
    '''Percentual_Norm Name Field
    '''</summary>
    Friend WithEvents Percentual_Norm As JaltaRioControls.JaltaRioTextBoxNumerico

    '''<summary>
    '''Separador_PIS Name Field
    '''</summary>
    Friend WithEvents Separador_PIS As System.Windows.Controls.Grid

    '''<summary>
    '''Grid_PIS_Substituicao Name Field
    '''</summary>
    Friend WithEvents Grid_PIS_Substituicao As System.Windows.Controls.Grid

    '''<summary>
    '''Calcula_PIS_Substituicao Name Field
    '''</summary>
    Friend WithEvents Calcula_PIS_Substituicao As JaltaRioControls.JaltaRioCheckBox

    '''<summary>
    '''PIS_Substituicao_Conteudo Name Field
    '''</summary>
    Friend WithEvents PIS_Substituicao_Conteudo As System.Windows.Controls.ScrollViewer

    '''<summary>
    '''Base_Calculo_Subst Name Field
    '''</summary>
    Friend WithEvents Base_Calculo_Subst As System.Windows.Controls.Grid

    '''<summary>
    '''Base_Subs_Soma_Frete Name Field
    '''</summary>
    Friend WithEvents Base_Subs_Soma_Frete As JaltaRioControls.JaltaRioCheckBox

    '''<summary>
    '''Base_Subst_Soma_Desp_Acess Name Field
    '''</summary>
    Friend WithEvents Base_Subst_Soma_Desp_Acess As JaltaRioControls.JaltaRioCheckBox

    '''<summary>
    '''Base_Subst_Retencao Name Field
    '''</summary>
    Friend WithEvents Base_Subst_Retencao As JaltaRioControls.JaltaRioCheckBox

    '''<summary>
    '''Percentual_Subst Name Field
    '''</summary>
    Friend WithEvents Percentual_Subst As JaltaRioControls.JaltaRioTextBoxNumerico

    '''<summary>
    '''Tela_Desabilitada_PIS Name Field
    '''</summary>
    Friend WithEvents Tela_Desabilitada_PIS As DisabledScreen
End Class
