' Declares UC_Avisos_Movimento with no members of its own, importing the same namespaces as the
' other notice controls.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports System.Data.Linq.SqlClient
Imports System.Data.SqlClient
Imports S9_Email
Imports S9_DirtyChecker
Public Class UC_Avisos_Movimento
    
  
End Class
