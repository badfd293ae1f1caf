Partial Class DockableScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Friend WithEvents Tela_Agenda_Busca As S9_Telas.DockableScreen

    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid

    Friend WithEvents Grid_Cabecalho As System.Windows.Controls.Grid

    Friend WithEvents Texto_Cabecalho As System.Windows.Controls.StackPanel

    Friend WithEvents Cab_Nome As System.Windows.Controls.TextBlock

    Friend WithEvents B_Minimizar As JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Destacar As JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Fechar As JaltaRioControls.JaltaRioButton

    Friend WithEvents BordaExterna_Escritorio As System.Windows.Controls.Border

    Friend WithEvents Buscar As JaltaRioControls.JaltaRioTextBox

    Friend WithEvents L_Resultado_Busca As System.Windows.Controls.TextBlock

    Friend WithEvents L_Resultado_Busca_Texto As System.Windows.Controls.TextBlock

    Friend WithEvents Template_Simples As JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Template_Medio As JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Template_Completo As JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Grid_Ultimas_Buscas As System.Windows.Controls.Grid

    Friend WithEvents Lista_Ultimas_Buscas As System.Windows.Controls.ListBox

    Friend WithEvents Grid_Resultado_Busca As System.Windows.Controls.Grid

    Friend WithEvents Grid_Busca_Agenda As System.Windows.Controls.Grid

    Friend WithEvents Lista_Busca_Agenda As System.Windows.Controls.ListBox

    Friend WithEvents Grid_Contatos As System.Windows.Controls.Grid

    Friend WithEvents Lista_Contatos As System.Windows.Controls.ListBox

    Friend WithEvents B_Novo As JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Editar As JaltaRioControls.JaltaRioButton

    Friend WithEvents Stack_Pagina As System.Windows.Controls.StackPanel

    Friend WithEvents L_Num_Pagina As System.Windows.Controls.TextBlock

    Friend WithEvents Botao_Volta_Pagina As JaltaRioControls.JaltaRioButton

    Friend WithEvents Botao_Avanca_Pagina As JaltaRioControls.JaltaRioButton

    Friend WithEvents Muitos_Resultados As System.Windows.Controls.StackPanel
End Class
