#If Not Modo_Silverlight Then
Option Explicit On
Option Strict On
Partial Public Class UC_Contagem_Produtos_Series
    Inherits System.Windows.Controls.UserControl
    
    #Region "XAML Generated Fields"
    
    Friend WithEvents Grid_Conteudo As System.Windows.Controls.Grid
    
    Friend WithEvents Grid_Series As JaltaRioControls.JaltaRioDataGrid
    
    Friend WithEvents Stack_Botoes_Laterais As System.Windows.Controls.StackPanel
    
    Friend WithEvents Button_Apagar As JaltaRioControls.JaltaRioButton
    
    Friend WithEvents Button_Apagar_Tudo As JaltaRioControls.JaltaRioButton
    
    Friend WithEvents Button_Voltar As JaltaRioControls.JaltaRioButton
    
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    Friend WithEvents Botoes_Controle_Tela As JaltaRioControls.JaltaRioCabecalho
    
    Friend WithEvents TextBox_Serie As JaltaRioControls.JaltaRioTextBox
    
    Friend WithEvents Button_Criar_Serie As JaltaRioControls.JaltaRioButton
    
    #End Region
End Class
#End If
