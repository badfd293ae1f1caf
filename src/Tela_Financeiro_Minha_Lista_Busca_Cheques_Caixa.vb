''' <summary>
''' Subclass that only forwards its controller and screen type to the base screen, adding a selector
''' that returns each item's Valor_Base.
''' </summary>
Public Class Tela_Financeiro_Minha_Lista_Busca_Cheques_Caixa : Inherits Tela_Financeiro_Minha_Lista_Busca_Cheques

    Public Sub New(Controlador_Externo As S9_Classes.Classe_Financeiro_Contas_v2, Tipo_Tela As Tipo_Tela_Busca_Cheque)
        MyBase.New(Controlador_Externo, Tipo_Tela, Function(F) F.Valor_Base)
    End Sub
 
End Class
