' Makes Tela_Transferencia_Entre_Filiais a WPF UserControl that implements ITela_Edicao_Local;
' this part adds no members.
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports JaltaRioControls

Public Class Tela_Transferencia_Entre_Filiais
    Inherits UserControl
    Implements ITela_Edicao_Local

End Class
