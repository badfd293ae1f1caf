' Declares an empty class; the general settings control creates and shows instances of it.
Imports JaltaRioControls.JaltaRioPopup
Imports S9_Classes.Classe_Saida_Tela_Ordem_Servico

Class Ajuda_Caract_Campos_Detalhes_Manut

End Class
