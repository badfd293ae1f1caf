Namespace Global.My

    ''' <summary>
    ''' The settings of the program that screens bind to in XAML (settings:MySettings.Default): the font the program's
    ''' panels are shown in.
    ''' </summary>
    Public NotInheritable Class MySettings

        Public Shared ReadOnly Property [Default] As New MySettings

        Public Property Fonte_Padrao_do_Programa As System.Windows.Media.FontFamily = New System.Windows.Media.FontFamily("Segoe UI")

    End Class

End Namespace
