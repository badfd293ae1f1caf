' Code-behind for a popup derived from JaltaRioPopup whose constructor only builds the
' XAML-declared interface through InitializeComponent.
Imports S9_Classes.Classe_Pedido_Vendas
Imports S9_Funcoes.Dialogo
Imports S9_Utilitarios_Dados.Uteis_Dados
Imports S9_Dirty_Checker.Dirty_Checker
Imports S9_Classes.Classe_Ramos_Atividade
Imports S9_Utilitarios_Dados

Public Class Ajuda_Pedido_Venda_Entrega_Operacoes
    Inherits JaltaRioControls.JaltaRioPopup

#Region "Construtor"

    Public Sub New()
        InitializeComponent()

    End Sub

#End Region

End Class
