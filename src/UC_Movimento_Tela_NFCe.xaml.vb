' Declares the control class without adding any members, fields or behavior.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports Xceed.Wpf.DataGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Transactions

Public Class UC_Movimento_Tela_NFCe

End Class
