' Declares the screen's class, which adds no members or logic of its own.
Imports F = S9_Funcoes.cls_Funcoes
Imports S9_Recursos
Imports S9_Telas.Ajuda_Tela
Imports JaltaRioControls
Public Class Tela_Configuracao_Layout_Email_Busca_Filtro

End Class
