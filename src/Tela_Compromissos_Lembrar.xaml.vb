Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Linq.Expressions


Public Class Tela_Compromissos_Lembrar
    Public Property Controlador As S9_Classes.Classe_Compromissos
    Public Sub New(ByVal Ordem_Compromisso As Integer)
        InitializeComponent()
        Controlador = New S9_Classes.Classe_Compromissos
        ' The appointment is looked up by Ordem, matching the number the window was opened with.
        Controlador.Acha1(Function(F) F.Ordem = Ordem_Compromisso, , True)

        ' Bindings in the window resolve against Controlador, not against the window itself.
        Me.DataContext = Controlador
    End Sub

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ''' Esta propriedade não do controle de cabeçalho deverá ser ativada toda vez, sendo que sua função é cancelar 
        ''' o redimencionamento, fechamento e quaisquer outras ações que o forms possa lançar através do cabeçalho
        e.Cancelar = True
        ''' Neste caso como o forms está sendo fechado, nós colocamos o comando Me.Close() a baixo, caso isso fosse uma
        ''' alteração de tamanho do formulário poderiamos cancelar ou fazer tratamentos que necessitem da manipulação do
        ''' tamanho da janela, e por fim dentro da tratativa das propriedades
        ''' e.NovoTamanho.Altura e.NovoTamanho.Largura colocar o código que altera o tamanho das telas
        Me.Close()
    End Sub

End Class
