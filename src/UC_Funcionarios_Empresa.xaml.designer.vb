Partial Public Class UC_Funcionarios_Empresa
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents MoveTransform As Global.System.Windows.Media.TranslateTransform

    Friend WithEvents Tela_em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Borda_Titulo As Global.System.Windows.Controls.Border

    Friend WithEvents Grid_Conteudo As Global.System.Windows.Controls.Grid

    Friend WithEvents Admissao As Global.JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Cargo As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Salario As Global.JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents B_Ajuda_Insalubridade As Global.System.Windows.Controls.ContentControl

    Friend WithEvents StackPanel_Insalubridade As Global.System.Windows.Controls.StackPanel

    Friend WithEvents Tipo_Insalubridade As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Demissao As Global.JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Motivo As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Mostra_Ponto As Global.JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Obriga_Ponto As Global.JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents B_Ajuda_Vale_Funcionarios As Global.System.Windows.Controls.ContentControl

    Friend WithEvents Valor_Maximo_Vales As Global.JaltaRioControls.JaltaRioTextBoxNumerico

    Friend WithEvents Codigo_Fornecedor As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Fornecedor As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents B_Novo_Fornecedor As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Borda_Entradas As Global.System.Windows.Controls.Border

    Friend WithEvents Uteis_Primeiro_Per1 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Uteis_Primeiro_Per2 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Uteis_Segundo_Per1 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Uteis_Segundo_Per2 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Uteis_Terceiro_Per1 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Uteis_Terceiro_Per2 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Sabados_Primeiro_Per1 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Sabados_Primeiro_Per2 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Sabados_Segundo_Per1 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Sabados_Segundo_Per2 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Sabados_Terceiro_Per1 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Sabados_Terceiro_Per2 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Domingos_Primeiro_Per1 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Domingos_Primeiro_Per2 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Domingos_Segundo_Per1 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Domingos_Segundo_Per2 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Domingos_Terceiro_Per1 As Global.JaltaRioControls.JaltaRioTimePicker

    Friend WithEvents Domingos_Terceiro_Per2 As Global.JaltaRioControls.JaltaRioTimePicker

End Class
