Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioPopup
Imports S9_Classe_Dados.Util.Log
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Mascara_Dados

''' <summary>
''' All behaviour comes from JaltaRioPopup; the layout is an empty Grid.
''' </summary>
Public Class Ajuda_Valor_Restante_D_F_C
    Inherits JaltaRioPopup

    Sub New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

    End Sub

End Class
