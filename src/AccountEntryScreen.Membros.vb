Imports S9_Ambiente.Enumerador.Financeiro

Partial Public Class AccountEntryScreen

    ''' <summary>
    ''' The entry of accounts to pay or to receive (Tipo_RecPag): the controller its pieces read, which is the screen's
    ''' data source, with a new account to type, the screen its log lines name and the change checker of the entry's tabs.
    ''' </summary>
    Public Sub New(Tipo_RecPag As Pagar_Receber)
        Controlador = New S9_Classes.Classe_Financeiro_Contas_Lancamento_v2(Tipo_RecPag, If(Tipo_RecPag = Pagar_Receber.Pagar, Tela_De_Origem.Contas_A_Pagar, Tela_De_Origem.Contas_A_Receber))
        Controlador.Nova_Linha()
        _Tela_Enum = If(Tipo_RecPag = Pagar_Receber.Pagar, S9_Ambiente.Enumerador.Tela_Origem_Logs.Contas_Pagar, S9_Ambiente.Enumerador.Tela_Origem_Logs.Contas_Receber)
        InitializeComponent()
        _DChecker = New S9_DirtyChecker.DirtyChecker With {.Container = Slider_Menu}
        DataContext = Controlador
    End Sub

End Class
