' This window is its own data source: on load it sets DataContext to itself, so the XAML bindings
' read Detalhe_Funcionario and Data_Ult_Movimento from this instance, and it puts focus on the
' Funcionario control. The employee list is built lazily the first time it is read.
' Data_Ult_Movimento raises PropertyChanged each time it is set, so bound controls update. The
' back button sets DialogResult to False and closes the window.
Imports System.ComponentModel
Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados.S9DbContext
Imports S9_Utilitarios_Dados

Public Class NotifyingWindow
    Implements INotifyPropertyChanged

    Private _Detalhe_Funcionario As Detalhes_Sub_Tabela(Of S9_Classe_Dados.Funcionarios)

    Public ReadOnly Property Detalhe_Funcionario As Detalhes_Sub_Tabela(Of S9_Classe_Dados.Funcionarios)
        Get
            ' Built once on first access and reused afterwards. The filter keeps only active
            ' employees with a code above zero, so code 0 or any inactive record is left out.
            If _Detalhe_Funcionario Is Nothing Then
                _Detalhe_Funcionario = New Detalhes_Sub_Tabela(Of S9_Classe_Dados.Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem", 999999, Function(F As S9_Classe_Dados.Funcionarios) F.Codigo > 0 AndAlso Not F.Inativo, "", Nothing)
            End If

            Return _Detalhe_Funcionario
        End Get
    End Property

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub Tela_Liberar_Login_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        DataContext = Me
        Funcionario.Focus()
    End Sub

    Private _Data_Ult_Movimento As Date?
    Public Property Data_Ult_Movimento As Date?
        Get
            Return _Data_Ult_Movimento
        End Get
        Set(value As Date?)
            _Data_Ult_Movimento = value
            ' The name string must match the property name exactly, or bound controls will not
            ' refresh.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Data_Ult_Movimento"))
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Async Sub B_Liberar_Click(sender As Object, e As RoutedEventArgs) Handles B_Liberar.Click

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        DialogResult = False
        Me.Close()

    End Sub

End Class
