' Asks for up to two salespeople during an XML import and reports the result through the
' Confirmado or Cancelado events. The import controller passed to the constructor is also the
' DataContext, and its Detalhe_Vendedor1 and Detalhe_Vendedor2 objects hold the chosen values. A
' magnifier click opens an employee search filtered to salespeople, and the result is written into
' the matching detail, or that detail is reset when nothing is picked. OK requires Vendedor 1,
' Back resets both details, and F2 and Escape act as OK and Back.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes, S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados

Public Class UC_Movimento_Importar_XML_Vendedores

    ''' <summary>
    ''' Set once in the constructor. The same object is the DataContext, so the bindings and this
    ''' code read and write the same detail objects.
    ''' </summary>
    Private _Controlador_Importacao As Classe_Importacao_XML

    Public ReadOnly Property Controlador_Importacao As Classe_Importacao_XML
        Get
            Return _Controlador_Importacao
        End Get
    End Property

    Private _Tela_Pai As MovementScreenBase

    ''' <summary>
    ''' The logical parent is looked up on first use and then cached. If the lookup returns Nothing,
    ''' it is tried again on the next access.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As MovementScreenBase
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Logica.Localiza_Logical_Parent(Of MovementScreenBase)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

    Public Event Cancelado()
    Public Event Confirmado()

    ''' <summary>
    ''' Tells the shared search routine which detail to fill and which fields to use for focus and
    ''' search text.
    ''' </summary>
    Private Enum Tipos_Busca
        Vendedor1 = 0
        Vendedor2 = 1
    End Enum

    Public Sub New(ByVal Controlador As Classe_Importacao_XML)

        InitializeComponent()
        _Controlador_Importacao = Controlador
        Me.DataContext = Controlador_Importacao
    End Sub

    Private Sub B_Ok_Click() Handles B_Ok.Click
        ' A Valor_Salvar of Nothing or 0 counts as unset. Vendedor 2 is not checked, so it is
        ' optional.
        If Controlador_Importacao.Detalhe_Vendedor1.Valor_Salvar Is Nothing OrElse Controlador_Importacao.Detalhe_Vendedor1.Valor_Salvar = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Vendedor 1' deve ser informado.", , , , , Tamanhos_Dialogo_Modal.Largura_Media, , Vendedor1_Busca)
            ' The error text is also put on the field itself, so the field shows the problem once
            ' the dialog is dismissed.
            Vendedor1_Busca.Mensagem_Erro = "O campo 'Vendedor 1' deve ser informado."
        Else
            ' The control is hidden before Confirmado is raised, so the owner receives the event
            ' after the control is hidden.
            Modulo_Animacoes.Ocultar_Tela(Me)
            RaiseEvent Confirmado()
        End If
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Both details are cleared so that choices from a cancelled session do not stay in the
        ' controller.
        Controlador_Importacao.Detalhe_Vendedor1.Inicializar()
        Controlador_Importacao.Detalhe_Vendedor2.Inicializar()

        'Ação de cancelar.
        Modulo_Animacoes.Ocultar_Tela(Me)

        RaiseEvent Cancelado()
    End Sub

    Private Sub Vendedor1_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Vendedor1_Busca.Clicou_Lupa
        Executa_Busca(Tipos_Busca.Vendedor1)
    End Sub

    Private Sub Vendedor2_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Vendedor2_Busca.Clicou_Lupa
        Executa_Busca(Tipos_Busca.Vendedor2)
    End Sub

    Private Sub Executa_Busca(ByVal Tipo As Tipos_Busca)

        ' Employee search with three templates (simple, medium and complete), using the employee
        ' filter screen and a fresh Classe_Funcionarios controller.
        Dim B As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                               {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                               "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                                               "Nome", New Tela_Funcionarios_Busca_Filtro, , , , , , , , , , , , , New Classe_Funcionarios(False, False))
        ' Limits the filter to salespeople only, excluding technicians and the combined options.
        With B.Controlador.Controlador_Filtro
            .Vendedor = True
            .Vendedor_Tecnico = False
            .Tecnico = False
            .Todos_Vendedor_Tecnico = False
        End With

        ' Photos are searched only while the complete template is active, and switching back turns
        ' them off again.
        AddHandler B.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                           B.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                       End Sub

        AddHandler B.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                            ' On cancel or an empty selection, only the detail of
                                            ' the field that opened the search is reset.
                                            If Cancelado OrElse Entidade_Selecionada Is Nothing Then
                                                'Vou desbloquear os controles para que o usuário possa selecionar outro.
                                                Select Case Tipo
                                                    Case Tipos_Busca.Vendedor1
                                                        Controlador_Importacao.Detalhe_Vendedor1.Inicializar()
                                                    Case Tipos_Busca.Vendedor2
                                                        Controlador_Importacao.Detalhe_Vendedor2.Inicializar()
                                                End Select
                                            Else
                                                Select Case Tipo
                                                    Case Tipos_Busca.Vendedor1
                                                        ' The three values are written while
                                                        ' Desabilita_Buscas is True, and the flag is cleared
                                                        ' afterwards. Valor_Salvar receives Ordem, which is
                                                        ' the value that the OK check tests.
                                                        Controlador_Importacao.Detalhe_Vendedor1.Desabilita_Buscas = True
                                                        Controlador_Importacao.Detalhe_Vendedor1.Valor_Chave = Entidade_Selecionada.Codigo
                                                        Controlador_Importacao.Detalhe_Vendedor1.Valor_Detalhe = Entidade_Selecionada.Apelido
                                                        Controlador_Importacao.Detalhe_Vendedor1.Valor_Salvar = Entidade_Selecionada.Ordem
                                                        Controlador_Importacao.Detalhe_Vendedor1.Desabilita_Buscas = False
                                                    Case Tipos_Busca.Vendedor2
                                                        Controlador_Importacao.Detalhe_Vendedor2.Desabilita_Buscas = True
                                                        Controlador_Importacao.Detalhe_Vendedor2.Valor_Chave = Entidade_Selecionada.Codigo
                                                        Controlador_Importacao.Detalhe_Vendedor2.Valor_Detalhe = Entidade_Selecionada.Apelido
                                                        Controlador_Importacao.Detalhe_Vendedor2.Valor_Salvar = Entidade_Selecionada.Ordem
                                                        Controlador_Importacao.Detalhe_Vendedor2.Desabilita_Buscas = False
                                                End Select
                                            End If
                                        End Sub

        ' Picks where focus goes after the search. From Vendedor 1 it moves to Vendedor 2, and
        ' from Vendedor 2 it moves to the OK button.
        Dim Controle_Foco As Control = Vendedor2_Busca
        Dim Controle_Pai As JaltaRioControls.JaltaRioTextBox = Vendedor1_Busca
        Select Case Tipo
            Case Tipos_Busca.Vendedor2
                Controle_Pai = Vendedor2_Busca
                Controle_Foco = B_Ok

        End Select

        ' The current text of the originating field is passed as the starting search term.
        B.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Em_Si, Controle_Foco, Controle_Pai.Text, New Thickness(30, 45, 30, 45), Controle_Pai, False)

    End Sub

    Private Sub UC_Movimento_Importar_XML_Vendedores_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front. Case Else clears the flag so that keys other than F2
        ' and Escape keep routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                B_Ok_Click()
            Case Key.Escape
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Movimento_Importar_XML_Vendedores_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Starts with the cursor on the required Vendedor 1 field.
        Vendedor1_Busca.Focus()
    End Sub

End Class
