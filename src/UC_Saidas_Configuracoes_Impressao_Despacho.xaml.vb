' Resets the three Argox dispatch print settings to 12, 50 and 100 on the enclosing
' Tela_Saidas_Configuracoes screen. If that reset changes any value, the handler enables the
' screen's B_Gravar button. The three numeric boxes are then refreshed so they show the new
' values.
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Public Class UC_Saidas_Configuracoes_Impressao_Despacho

    ''' <summary>
    ''' The visual tree is searched again on every read, and the click handler reads this property
    ''' many times.
    ''' </summary>
    Public ReadOnly Property Tela_Pai() As Tela_Saidas_Configuracoes
        Get
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Saidas_Configuracoes)(Me, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Each value is compared before it is overwritten. Running the checks after the assignments
    ''' would always find the defaults and never enable saving. Example: temperature 15 enables
    ''' B_Gravar at the first check, and the later checks are skipped.
    ''' </summary>
    Private Sub B_Restaurar_Padrao_Despacho_Click(sender As Object, e As RoutedEventArgs) Handles B_Restaurar_Padrao_Despacho.Click

        If Not Tela_Pai.B_Gravar.IsEnabled AndAlso Not Tela_Pai.Configuracao.TEMPERATURA_DESPACHO_ARGOX = 12 Then
            Tela_Pai.B_Gravar.IsEnabled = True
        End If
        If Not Tela_Pai.B_Gravar.IsEnabled AndAlso Not Tela_Pai.Configuracao.DESPACHO_ARGOX_MARGEM_ESQUERDA = 50 Then
            Tela_Pai.B_Gravar.IsEnabled = True
        End If
        If Not Tela_Pai.B_Gravar.IsEnabled AndAlso Not Tela_Pai.Configuracao.DESPACHO_ARGOX_MARGEM_SUPERIOR = 100 Then
            Tela_Pai.B_Gravar.IsEnabled = True
        End If

        Tela_Pai.Configuracao.TEMPERATURA_DESPACHO_ARGOX = 12
        Tela_Pai.Configuracao.DESPACHO_ARGOX_MARGEM_ESQUERDA = 50
        Tela_Pai.Configuracao.DESPACHO_ARGOX_MARGEM_SUPERIOR = 100

        ' UpdateTarget copies the new source values into each box's Valor, so the screen shows the
        ' defaults.
        Temperatura_Despacho.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()
        Margem_Esquerda_Despacho.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()
        Margem_Superior_Despacho.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateTarget()

    End Sub

End Class
