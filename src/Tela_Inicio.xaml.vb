' Runs the controller's count searches one after another. After each search finishes, it clears
' that search's busy flag and notifies bindings. Each step raises PropertyChanged for its own flag
' and also for Controlador, so views bound to the controller's results refresh.
Imports System.ComponentModel
Partial Public Class CountSearchScreen
    Implements INotifyPropertyChanged




    ''' <summary>
    ''' This is an Async Sub, so callers cannot await it. An exception from any step is caught here
    ''' and shown as a dialog.
    ''' </summary>
    Private Async Sub Pesquisar_Retirada_Livros()
        Try
            ' The order is fixed: Movimento, Cadastro, Financeiro, Escritorio, then Sistema. Each
            ' awaited search starts only after the previous one completes.
            Await Controlador.Pesquisar_Contagens_Movimento()

            _Pesquisando_Movimento = False
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Pesquisando_Movimento"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador"))

            Await Controlador.Pesquisar_Contagens_Cadastro()

            _Pesquisando_Cadastro = False
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Pesquisando_Cadastro"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador"))

            Await Controlador.Pesquisar_Contagens_Financeiro()

            _Pesquisando_Financeiro = False
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Pesquisando_Financeiro"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador"))

            Await Controlador.Pesquisar_Contagens_Escritorio()

            _Pesquisando_Escritorio = False
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Pesquisando_Escritorio"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador"))

            Controlador.Pesquisar_Contagens_Sistema()

            _Pesquisando_Sistema = False
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Pesquisando_Sistema"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador"))
        Catch ex As Exception
            ' A failure stops the chain, and the failing step's flag and every later flag stay
            ' unchanged.
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", "Um erro ocorreu ao buscar os registros: " + ex.Message)
        End Try

    End Sub

End Class
