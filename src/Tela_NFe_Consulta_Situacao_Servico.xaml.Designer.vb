Partial Class Tela_NFe_Consulta_Situacao_Servico
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid

    Friend WithEvents Botoes_Controle_Tela As JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Titulo As System.Windows.Controls.TextBlock

    Friend WithEvents Icone_Corporate As System.Windows.Controls.ContentControl

    Friend WithEvents Cod_Situacao As System.Windows.Controls.TextBox

    Friend WithEvents Text_Situacao As System.Windows.Controls.TextBox

    Friend WithEvents Tempo_Medio As System.Windows.Controls.TextBox

    Friend WithEvents B_Consultar As JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Ver_XML As JaltaRioControls.JaltaRioButton
End Class
