' Runs a screen that launches the components of a composite product into a movement, with a shared
' entry point that builds the screen around a Classe_Movimento controller and awaits the result of
' showing it. Confirmar shows a circular wait overlay and asks the controller to load the
' components for the typed quantity. It then hides the overlay and takes one of three paths: an
' error dialog, a list of items that were not launched, or leaving the screen. Ocultar_Tela hides
' the screen and then sets the result of _Task to Nothing.
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Telas.Funcoes_Tela
Imports System.Threading.Tasks
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ComponentLaunchScreen
    Inherits UserControl

    ''' <summary>
    ''' Builds a new instance bound to the given containers and controller, then returns whatever
    ''' the instance-level Exibir overload yields once awaited.
    ''' </summary>
    Public Shared Async Function Exibir(Container_Raiz As Grid, Tela_Em_Si As Grid, Controlador As Classe_Movimento) As Task(Of Object)
        Dim Tela As New ComponentLaunchScreen(Container_Raiz, Tela_Em_Si, Controlador)
        Return Await Tela.Exibir(Container_Raiz, Tela_Em_Si)
    End Function

    Private Async Function Confirmar() As Task

        ' Erro stays empty on success, and only a caught exception fills it.
        Dim Erro As String = ""
        ' Focus defaults to the confirm button and moves only when a validation exception names
        ' the product or quantity field.
        Dim Foco As UIElement = Me.Button_Confirmar

        Dim _Espera As Espera_Circular
        _Espera = New Espera_Circular

        ' The overlay goes up before the controller call so the user sees progress during the
        ' load, and it is hidden again whatever the outcome.
        Await Modulo_Animacoes.Exibir_TelaAsync(_Espera, Me._Container_Raiz, Me.Tela_Em_Si_Lancar_Componentes_Industria, True, 300, 0, True, Nothing, True, Nothing)

        Dim Itens_Nao_Lancados As Dictionary(Of S9_Classes.Movimento_Item, Exception) = Nothing

        Try
            ' CDec runs inside the Try, so a quantity that cannot be converted to Decimal lands in
            ' the general Exception branch and is shown as a message. The dictionary pairs each
            ' item that was not launched with the exception that stopped it.
            Itens_Nao_Lancados = Await Me._Controlador.Carregar_Componentes_Produto_Composto(CDec(Me.Quantidade.Valor))
        Catch ex As Campo_Obrigatorio_Branco
            ' Marks the offending field and moves focus there, while any other field name leaves
            ' only the dialog message.
            Select Case ex.Nome_Campo
                Case "Produto"
                    Me.Busca_Produto.Mensagem_Erro = ex.Message
                    Foco = Me.Busca_Produto
                Case "Quantidade"
                    Me.Quantidade.Mensagem_Erro = ex.Message
                    Foco = Me.Quantidade
            End Select
            Erro = ex.Message
        Catch ex As Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Produto"
                    Me.Busca_Produto.Mensagem_Erro = ex.Message
                    Foco = Me.Busca_Produto
                Case "Quantidade"
                    Me.Quantidade.Mensagem_Erro = ex.Message
                    Foco = Me.Quantidade
            End Select
            Erro = ex.Message
        Catch ex As Exception
            Erro = ex.Message
        End Try

        Await Modulo_Animacoes.Ocultar_TelaAsync(_Espera, 300, 0, True, False, Nothing)

        Me.Busca_Produto.Focus()

        ' Errors take priority over partial results, so the item list appears only when no
        ' exception was caught. Voltar runs only when nothing failed and the dictionary is null or
        ' empty.
        If Not String.IsNullOrWhiteSpace(Erro) Then
            Await Dialogo.ExibirAsync(Me._Container_Raiz, Me.Tela_Em_Si_Lancar_Componentes_Industria, "Atenção", Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Foco, "", TextAlignment.Center, False, True, False)
        ElseIf Itens_Nao_Lancados IsNot Nothing AndAlso Itens_Nao_Lancados.Any Then
            UC_Movimento_Erro_Item_Nao_Importado.Exibir(Itens_Nao_Lancados, Me._Container_Raiz, Me.Tela_Em_Si_Lancar_Componentes_Industria, "Itens não lançados", Me.Busca_Produto)
        Else
            Me.Voltar()
        End If

    End Function

    Private Async Function Ocultar_Tela() As Task
        Await Modulo_Animacoes.Ocultar_TelaAsync(Me, 300, 0, True, False, Nothing)
        ' The result is always Nothing and is set only after the hide animation finishes.
        Me._Task.SetResult(Nothing)
    End Function

    Partial Public Class Movimento_Lancar_Componentes_Industria
        Inherits BindableBase

    End Class

End Class
