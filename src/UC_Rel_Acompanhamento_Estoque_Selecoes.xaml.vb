' Empty code-behind class for the selections control; adds no behavior.
Imports System.Windows.Controls
Public Class UC_Rel_Acompanhamento_Estoque_Selecoes

End Class
