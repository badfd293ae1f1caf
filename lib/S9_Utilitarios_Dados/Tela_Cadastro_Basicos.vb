Imports System.Windows.Controls

''' <summary>
''' The window of a basic register over the screen that opened it: it holds the register
''' (UC_Cadastro_Basico_Inativo or a variant) that Detalhes_Sub_Tabela.Cadastro_Basico or
''' Tela_Cadastro_Basicos(Of T) loads.
''' </summary>
Public Class Tela_Cadastro_Basicos
    Inherits UserControl

    Public Sub New(Tela As UserControl)
        Content = Tela
    End Sub

End Class
