''' <summary>The panel's place in the office tab of the notices board: its controller is the board's notice.</summary>
Partial Public Class UC_Documentos_Vencidos

    Public ReadOnly Property Tela_Pai As UC_Telas_Escritorio

    Public Sub Configurar(Tela_Pai As UC_Telas_Escritorio)
        _Tela_Pai = Tela_Pai
        Controlador = Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Documentos_Vencidos
        DataContext = Controlador
    End Sub

    Public Async Sub Atualizar_Grid(Configuracoes_Funcionarios As S9_Classes.Classe_Funcionarios_Configuracoes_Avisos)
        Await Controlador.Atualizar_Aviso()
    End Sub

End Class
