Imports System.Windows.Controls

''' <summary>
''' Lógica interna para Tela_Aviso_Contingencia_Movimento.xaml
''' </summary>
Partial Public Class Tela_Aviso_Contingencia_Movimento
    Inherits UserControl
#Region "Contrutores"
    ''' <summary>
    ''' The banner of the issuing modes not normal (Texto) on top of a movement screen.
    ''' </summary>
    Public Sub New(Texto As String)
        ' Esta chamada é exigida pelo Designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada inicializar-Componente().
        Texto_Aviso.Text = Texto.Replace(Environment.NewLine, "  |  ")

    End Sub
#End Region

    ''' <summary>
    ''' While the current branch issues its NF-e or NFC-e in a contingency mode (Classe_NFe_Contingencia.Aviso_Contingencia),
    ''' a movement screen shows the notice (ContingencyWarningScreen) as it opens and keeps this banner on top of it.
    ''' </summary>
    Public Shared Sub Exibir(Tela_Raiz As Grid, Tela_Em_Si As Grid)
        Dim Filial = S9_Ambiente.Ambiente.Filial_Atual.Instancia
        If Filial Is Nothing Then Exit Sub
        Dim Texto As String = S9_Classes.Classe_NFe_Contingencia.Aviso_Contingencia(CInt(Filial.NFe_Tipo_Emissao), CInt(Filial.NFCe_Tipo_Emissao))
        If Texto = "" Then Exit Sub
        Dim Faixa As New Tela_Aviso_Contingencia_Movimento(Texto)
        Grid.SetRowSpan(Faixa, Math.Max(1, Tela_Raiz.RowDefinitions.Count))
        Grid.SetColumnSpan(Faixa, Math.Max(1, Tela_Raiz.ColumnDefinitions.Count))
        Panel.SetZIndex(Faixa, 1000)
        Tela_Raiz.Children.Add(Faixa)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(New ContingencyWarningScreen(Texto), Tela_Raiz, Tela_Em_Si)
    End Sub

End Class
