Imports S9_Classes
Imports S9_Ambiente
Imports System.ComponentModel
Partial Public Class Tela_Movimento_Layout_Saida_Tabela_Vendedor
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Created before the constructor body runs; assigning another controller later leaves
    ''' DataContext on this first instance.
    ''' </summary>
    Public Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida = New Classe_Movimento_Saida_Tela_Saida(False, Enumerador.Movimento.Telas.Telas_Movimento.Saida_Pdv)

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada de InitializeComponent().
        Me.DataContext = Controlador_Movimento
    End Sub


End Class
