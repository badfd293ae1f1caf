Option Strict On
Option Explicit On


Partial Public Class Tela_ProdServ_Busca

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Grid_Cabecalho As Global.System.Windows.Controls.Grid

    Friend WithEvents Texto_Cabecalho As Global.System.Windows.Controls.StackPanel

    Friend WithEvents Cab_Nome As Global.System.Windows.Controls.TextBlock

    Friend WithEvents B_Minimizar As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Destacar As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Fechar As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents BordaExterna_Cadastro As Global.System.Windows.Controls.Border

    Friend WithEvents Buscar As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Menu_Ativo_Inativo As Global.System.Windows.Controls.Menu

    Friend WithEvents M_Ativo_Inativo As Global.JaltaRioControls.JaltaRioMenuItem

    Friend WithEvents Ativo_Ativo As Global.JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Ativo_Inativo As Global.JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Ativo_Todos As Global.JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Ativo_Ok As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Texto_Ativo_Inativo As Global.System.Windows.Controls.TextBlock

    Friend WithEvents M_Classe As Global.JaltaRioControls.JaltaRioMenuItem

    Friend WithEvents Busca_Classe As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Classe As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Classe_Ok As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Texto_Classe As Global.System.Windows.Controls.TextBlock

    Friend WithEvents M_SubClasse As Global.JaltaRioControls.JaltaRioMenuItem

    Friend WithEvents Busca_SubClasse As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_SubClasse As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents SubClasse_Ok As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Texto_SubClasse As Global.System.Windows.Controls.TextBlock

    Friend WithEvents B_Gravar As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Limpar As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents L_Resultado_Busca As Global.System.Windows.Controls.TextBlock

    Friend WithEvents L_Resultado_Busca_Texto As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Template_Simples As Global.JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Template_Medio As Global.JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Template_Completo As Global.JaltaRioControls.JaltaRioRadioButton

    Friend WithEvents Grid_Ultimas_Buscas As Global.System.Windows.Controls.Grid

    Friend WithEvents Lista_Ultimas_Buscas As Global.System.Windows.Controls.ListBox

    Friend WithEvents Grid_Busca As Global.System.Windows.Controls.Grid

    Friend WithEvents Lista_Busca As Global.System.Windows.Controls.ListBox

    Friend WithEvents B_Novo As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Editar As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Stack_Paginas As Global.System.Windows.Controls.StackPanel

    Friend WithEvents L_Num_Pagina As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Botao_Volta_Pagina As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Botao_Avanca_Pagina As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Muitos_Resultados As Global.System.Windows.Controls.StackPanel
End Class
