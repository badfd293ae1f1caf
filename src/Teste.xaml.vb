' Declares an empty Teste class, allowing late binding but requiring declared variables.
Option Strict Off
Option Explicit On

Imports S9_Classes

Public Class Teste
End Class
