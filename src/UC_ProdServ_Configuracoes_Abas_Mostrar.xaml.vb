' Exposes only a settable ProdServConfigScreen reference through Tela_Pai.
Imports System.Windows.Media.Animation

Public Class ProductConfigTabs

    Public Property Tela_Pai As ProdServConfigScreen

End Class
