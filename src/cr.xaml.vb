' Declares the controls of a search-filter user control as repeated criterion groups. Each group
' has an outer grid, a check box, an inner grid and one or more input controls for that criterion.
' The inputs are text boxes, numeric text boxes, a combo box, or a pair of date pickers. The class
' body only exposes these controls as Friend WithEvents fields. Because of WithEvents, a method
' declared with a Handles clause on one of them is attached when the field is assigned and
' detached when the field is reassigned.
Partial Public Class AccountsSearchScreen
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Outer container of the description criterion. The sequence of outer grid, check box, inner
    ''' grid and inputs repeats for every group below, so a new criterion should keep that order and
    ''' naming pattern.
    ''' </summary>
    Friend WithEvents Grid_Geral_Descricao As System.Windows.Controls.Grid

    Friend WithEvents Check_Descricao As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Descricao As System.Windows.Controls.Grid

    Friend WithEvents Descricao As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Geral_Caixa As System.Windows.Controls.Grid

    Friend WithEvents Check_Caixa As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Caixa As System.Windows.Controls.Grid

    ''' <summary>
    ''' Caixa_Busca and Caixa_Nome are two separate text boxes in the same inner grid, unlike the
    ''' single-input groups around them.
    ''' </summary>
    Friend WithEvents Caixa_Busca As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Caixa_Nome As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Geral_Valor As System.Windows.Controls.Grid

    Friend WithEvents Check_Valor As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Valor As System.Windows.Controls.Grid

    ''' <summary>
    ''' Combo box paired with the numeric Valor box. The value criterion is the only group that
    ''' combines a combo box with its input.
    ''' </summary>
    Friend WithEvents Valor_Opcoes As JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Valor As JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents Grid_Geral_Vencimento As System.Windows.Controls.Grid

    Friend WithEvents Check_Vencimento As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Vencimento As System.Windows.Controls.Grid

    ''' <summary>
    ''' Date pickers come in pairs for the Vencimento, Emissao, Recebimento and Protestado groups,
    ''' each pair sharing one inner grid.
    ''' </summary>
    Friend WithEvents Venc_Inicio As JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Venc_Ate As JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Grid_Geral_Emissao As System.Windows.Controls.Grid

    Friend WithEvents Check_Emissao As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Emissao As System.Windows.Controls.Grid

    Friend WithEvents Emissao_Inicio As JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Emissao_Ate As JaltaRioControls.JaltaRioDatePicker

    ''' <summary>
    ''' The outer grid carries the Quitacao name, while its check box and inner grid use
    ''' Recebimento. Code that refers to this group must use each name exactly as declared.
    ''' </summary>
    Friend WithEvents Grid_Geral_Quitacao As System.Windows.Controls.Grid

    Friend WithEvents Check_Recebimento As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Recebimento As System.Windows.Controls.Grid

    Friend WithEvents Rec_Inicio As JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Rec_Ate As JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Grid_Geral_Nota_Fiscal As System.Windows.Controls.Grid

    Friend WithEvents Check_Nota As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Nota As System.Windows.Controls.Grid

    Friend WithEvents Nota As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Geral_Cupom_Fiscal As System.Windows.Controls.Grid

    Friend WithEvents Check_Cupom As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Cupom As System.Windows.Controls.Grid

    ''' <summary>
    ''' Cupom uses the numeric text box type. Nota, Sequencia, Nosso_Numero, Numero_Cartao,
    ''' Numero_Cheque and Parcela are declared as plain text boxes.
    ''' </summary>
    Friend WithEvents Cupom As JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents Grid_Geral_Sequencia As System.Windows.Controls.Grid

    Friend WithEvents Check_Sequencia As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Sequencia As System.Windows.Controls.Grid

    Friend WithEvents Sequencia As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Geral_Nosso_Numero As System.Windows.Controls.Grid

    Friend WithEvents Check_Nosso_Numero As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Nosso_Numero As System.Windows.Controls.Grid

    Friend WithEvents Nosso_Numero As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Geral_Numero_Cartao As System.Windows.Controls.Grid

    Friend WithEvents Check_Numero_Cartao As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Numero_Cartao As System.Windows.Controls.Grid

    Friend WithEvents Numero_Cartao As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Geral_Numero_Cheque As System.Windows.Controls.Grid

    Friend WithEvents Check_Numero_Cheque As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Numero_Cheque As System.Windows.Controls.Grid

    Friend WithEvents Numero_Cheque As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Geral_Parcela As System.Windows.Controls.Grid

    Friend WithEvents Check_Parcela As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Parcela As System.Windows.Controls.Grid

    Friend WithEvents Parcela As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Geral_Data_Protestado As System.Windows.Controls.Grid

    Friend WithEvents Check_Data_Protestado As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Data_Protestado As System.Windows.Controls.Grid

    ''' <summary>
    ''' Prot_De pairs with Prot_Ate, while the other date pairs use Inicio or Inicio-style first
    ''' names. Handler code must match these names rather than the other groups' pattern.
    ''' </summary>
    Friend WithEvents Prot_De As JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Prot_Ate As JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Grid_Geral_Administradora_Cartao As System.Windows.Controls.Grid

    Friend WithEvents Check_Adm_Cartao As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Adm_Cartao As System.Windows.Controls.Grid

    ''' <summary>
    ''' Adm_Cartao_Busca and Adm_Cartao_Nome follow the same two-text-box layout as the Caixa group.
    ''' </summary>
    Friend WithEvents Adm_Cartao_Busca As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Adm_Cartao_Nome As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Geral_Bandeira As System.Windows.Controls.Grid

    Friend WithEvents Check_Bandeira As JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Grid_Bandeira As System.Windows.Controls.Grid

End Class
