' Code-behind class paired with a XAML user control, adding no members of its own.
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Telas.Telas


Public Class UC_Financeiro_Conciliacao_Informacoes_Credito


End Class
