''' <summary>
''' Scale setup screen whose constructor only sets Cabecalho.Mostra_Acoplar_Desacoplar to False
''' after base construction.
''' </summary>
Public Class Tela_Configuracao_Balanca_Fiscal
    Inherits Tela_Configuracao_Balanca

    Public Sub New()
        MyBase.New()
        Me.Cabecalho.Mostra_Acoplar_Desacoplar = False
    End Sub

End Class
