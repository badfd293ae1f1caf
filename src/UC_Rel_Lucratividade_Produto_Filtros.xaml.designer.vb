Partial Public Class UC_Rel_Lucratividade_Produto_Filtros

    Friend WithEvents Busca_Vendedor As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Vededor As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Busca_Classe_Cliente As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Classe As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Busca_Fabricante As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Fabricante As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Busca_Classe As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Classe_2 As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Busca_SubClasse As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_SubClasse As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Busca_Grupo As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Grupo As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Busca_Familia As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Familia As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grupo_Pesquisas As Global.System.Windows.Controls.Grid

    Friend WithEvents Detalhe_Pesquisa1 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Text_Pesquisa1 As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Descricao_Pesquisa1 As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Detalhe_Pesquisa2 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Text_Pesquisa2 As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Descricao_Pesquisa2 As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Detalhe_Pesquisa3 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Text_Pesquisa3 As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Descricao_Pesquisa3 As Global.JaltaRioControls.JaltaRioTextBox
End Class
