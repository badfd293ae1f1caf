' Holds a Task field, declared Shadows, for loading the products datagrid selection.
Partial Public Class Tela_Configurar_Classes_Impostos
            Inherits System.Windows.Controls.UserControl
            Implements ITela_Pai_Menu_Fiscal

    Shadows _Task_Carregar_Selecao_Datagrid_Produtos As Task
End Class
