' Code-behind class that adds no members, handlers or behavior of its own.
Imports System.Windows.Controls.Primitives

Public Class UC_Mensagem_Movimento

End Class
