''' <summary>
''' The window an undocked screen (JaltaRioTela_Acoplavel) lives in. Closing it asks the screen to close, so the
''' screen's header events (Antes_Fechar) can still cancel; Permitir_Fechar False keeps it open.
''' </summary>
Public Class JaltaRioJanela_Host
    Inherits Window

    Private ReadOnly _Tela As JaltaRioTela_Acoplavel
    Private _Fechando_Pelo_Codigo As Boolean

    ''' <summary>False keeps the window open when the user tries to close it.</summary>
    Public Property Permitir_Fechar As Boolean = True

    Public Sub New(Tela As JaltaRioTela_Acoplavel)
        _Tela = Tela
        Title = Tela.Titulo_Janela
        If Tela.Icon IsNot Nothing Then Icon = Tela.Icon
        ShowInTaskbar = True
        WindowStartupLocation = Tela.WindowStartupLocation
        ResizeMode = If(Tela.Exibir_Resize, Tela.ResizeMode, ResizeMode.NoResize)
        SizeToContent = SizeToContent.Manual

        ' The size the screen asks for (or the size it had docked), never below its minimum.
        Dim Largura = If(Not Double.IsNaN(Tela.Width) AndAlso Tela.Width > 0, Tela.Width, Tela.ActualWidth)
        Dim Altura = If(Not Double.IsNaN(Tela.Height) AndAlso Tela.Height > 0, Tela.Height, Tela.ActualHeight)
        MinWidth = Math.Max(Tela.Largura_Minima, Tela.MinWidth)
        MinHeight = Math.Max(Tela.Altura_Minima, Tela.MinHeight)
        If Largura > 0 Then Width = Math.Max(Largura + 16, MinWidth) Else Width = Math.Max(1024, MinWidth)
        If Altura > 0 Then Height = Math.Max(Altura + 39, MinHeight) Else Height = Math.Max(700, MinHeight)

        Tela._Janela_Host = Me
        Content = Tela
    End Sub

    Public ReadOnly Property Tela As JaltaRioTela_Acoplavel
        Get
            Return _Tela
        End Get
    End Property

    ''' <summary>Closes the window because the screen closed or was docked.</summary>
    Friend Sub Fechar_Tela()
        _Fechando_Pelo_Codigo = True
        Content = Nothing
        If _Tela._Janela_Host Is Me Then _Tela._Janela_Host = Nothing
        Close()
    End Sub

    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        If Not _Fechando_Pelo_Codigo Then
            e.Cancel = True
            If Permitir_Fechar Then _Tela.Solicitar_Fechamento()
        End If
        MyBase.OnClosing(e)
    End Sub

    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        _Tela.Notificar_Ativou()
    End Sub

    Protected Overrides Sub OnDeactivated(e As EventArgs)
        MyBase.OnDeactivated(e)
        _Tela.Notificar_Desativou()
    End Sub

End Class
