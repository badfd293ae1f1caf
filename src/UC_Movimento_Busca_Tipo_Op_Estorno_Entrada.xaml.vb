' Declares a UserControl subclass that adds no members or behavior here.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports S9_Funcoes
Imports JaltaRio_Funcoes.Modulo_Utilidades

Public Class UC_Movimento_Busca_Tipo_Op_Entrada
    Inherits UserControl

End Class
