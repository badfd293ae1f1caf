Imports System.Windows.Controls.Primitives

''' <summary>
''' Payment-forms help popup; name must stay equal to its XAML x:Class.
''' </summary>
Public Class Ajuda_Formas_Pagamento_CliFor


End Class
