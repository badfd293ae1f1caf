''' <summary>
''' Joins the XAML-generated partial class, which declares B_Gravar and B_Voltar.
''' </summary>
Public Class Tela_Configurar_Conciliacao_Bancaria

End Class
