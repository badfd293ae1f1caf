Partial Class Tela_Recuperar_Remarcacao_Preco_XML
    Inherits Global.JaltaRioControls.JaltaRioTela_Acoplavel

    Friend WithEvents Tela_Raiz_Importar_XML As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si_Importar_XML As Global.System.Windows.Controls.Grid

    Friend WithEvents Cabecalho As Global.JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Cab_Nome As Global.System.Windows.Controls.TextBlock

    Friend WithEvents B_Ajuda_Remarcacao_Preco As Global.System.Windows.Controls.ContentControl

    Friend WithEvents Grid_Conteudo As Global.System.Windows.Controls.Grid

    Friend WithEvents Caminho_Arquivo_Importar As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents B_Alterar_Caminho As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Grid_Dados_XML As Global.System.Windows.Controls.Grid

    Friend WithEvents Tabela_XML As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Grid_Produtos As Global.System.Windows.Controls.Grid

    Friend WithEvents DataGrid_Importar As Global.JaltaRioControls.JaltaRioDataGrid

    Friend WithEvents B_Imprimir As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Grid_Erros_Importacao As Global.System.Windows.Controls.Grid

    Friend WithEvents Lista_Erros_Importacao As Global.JaltaRioControls.JaltaRioListBox

    Friend WithEvents Botao_Imprimir_Erros As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Gravar_Importacao As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Limpar As Global.JaltaRioControls.JaltaRioButton
End Class
