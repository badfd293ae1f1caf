' Abstract WPF user control that declares no members of its own here.
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Public MustInherit Class UC_Movimento_Prod_Serv
    Inherits UserControl

End Class
