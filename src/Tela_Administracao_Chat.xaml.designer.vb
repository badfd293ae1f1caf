Partial Public Class Tela_Administracao_Chat

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Cab_Nome As Global.System.Windows.Controls.TextBlock

    Friend WithEvents BordaExterna_Escritorio As Global.System.Windows.Controls.Border

    Friend WithEvents Grid_Espera As Global.System.Windows.Controls.Grid

    Friend WithEvents Buscar As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents L_Resultado_Busca As Global.System.Windows.Controls.TextBlock

    Friend WithEvents L_Resultado_Busca_Texto As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Lista_Busca As Global.JaltaRioControls.JaltaRioListBox

    Friend WithEvents Stack_Paginas As Global.System.Windows.Controls.StackPanel

    Friend WithEvents L_Num_Pagina As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Botao_Volta_Pagina As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Botao_Avanca_Pagina As Global.JaltaRioControls.JaltaRioButton
End Class
