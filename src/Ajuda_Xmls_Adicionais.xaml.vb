Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls


Partial Public Class Ajuda_Xmls_Adicionais


End Class
