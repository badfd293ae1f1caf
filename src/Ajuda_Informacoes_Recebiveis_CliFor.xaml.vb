Imports System.Windows.Controls.Primitives

''' <summary>
''' Receivables help popup; its vertical layout relies on negative margins in XAML.
''' </summary>
Public Class Ajuda_Informacoes_Recebiveis_CliFor

End Class
