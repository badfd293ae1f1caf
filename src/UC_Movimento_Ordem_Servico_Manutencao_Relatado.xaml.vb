' Guards the thirty text boxes of a service-order screen against typing by users who lack the
' matching permission. The boxes form three chains of ten: the reported problem, the problem found
' and the service performed. Every typed character raises PreviewTextInput, and its handler first
' reads the chain's permission flag from the parent screen's controller. When the flag is false,
' the handler shows a warning dialog naming the current user and swallows the input. When it is
' true, boxes 1 to 9 call the Transfere_Texto_Tamanho_Maximo extension with the controller's
' shared length limit and the next box of the same chain.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Extensoes

''' <summary>
''' The only state this user control holds is the parent link. Permissions, the length limit, the
''' dialog host and the current user are all read again on each event, so nothing is cached between
''' keystrokes.
''' </summary>
Public Class UC_Movimento_Ordem_Servico_Manutencao_Relatado
    ''' <summary>
    ''' Back-reference to the owning screen, which supplies Controlador (permission flags and length
    ''' limit) and the Tela_Raiz and Tela_Em_Si passed to the dialog. Every handler dereferences it
    ''' first, so the owner must assign it before the user can type; left Nothing, the first
    ''' keystroke raises a NullReferenceException.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao

    ''' <summary>
    ''' InitializeComponent creates the named boxes from the XAML, and the Handles clauses below
    ''' bind to those fields, so the constructor needs no event wiring of its own.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Restringe a entrada das linhas de comentário para o tamanho máximo permitido, passando para a próxima linha no caso de atingir o tamanho antes do final da entrada do texto. Ex: 100 caracteres na linha 1 e restante para linha 2.
    ''' </summary>
    Private Sub Problema_Box1_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box1.PreviewTextInput

        ' Permission is read from the controller on every keystroke rather than once at load, so a
        ' change to PODE_ALTERAR_PROBLEMA_RELATADO takes effect on the next character typed.
        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            ' The current user's Apelido is inserted between quotes so the warning names whoever
            ' lacks the right.
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            ' A warning dialog at the Minimo size is raised for each rejected character, so
            ' holding a key down repeats it; the box being edited is passed in along with the
            ' parent's root and own screen.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box1, Nothing, "", TextAlignment.Center, False, True, False)
            ' Marking the event handled stops WPF from inserting the composed text into the box,
            ' so its content stays exactly as it was.
            e.Handled = True
            ' Returning here keeps the overflow step below from running for a denied user, so
            ' nothing is pushed into Box2 either.
            Return
        End If

        ' CType requires the controller to be a Classe_Saida_Tela_Ordem_Servico; any other type
        ' throws InvalidCastException on the first permitted keystroke. The limit is read from
        ' that controller each time, and Box2 is named as the next box of the reported-problem
        ' chain.
        Problema_Box1.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box2)

    End Sub

    ''' <summary>
    ''' Second box of the reported-problem chain. It repeats Box1's permission check and names Box3
    ''' as its successor, so a long description can cascade from Box1 to Box2 to Box3 as each fills.
    ''' </summary>
    Private Sub Problema_Box2_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box2.PreviewTextInput

        ' The same flag as Box1, so all ten reported-problem boxes are allowed or denied together.
        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box2, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If

        ' Worked pairing: Box1 passes Box2, Box2 passes Box3, and so on, so box k always names box
        ' k+1. That fixed pairing is what lets text flow forward in order.
        Problema_Box2.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box3)

    End Sub

    ''' <summary>
    ''' Third box of the reported-problem chain, with the same deny-or-forward steps as the boxes
    ''' above.
    ''' </summary>
    Private Sub Problema_Box3_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box3.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            ' Here the dialog receives Box3, the box that raised the event, rather than the first
            ' box of the chain.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box3, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Box4 is the successor. The link is written into each handler, so renaming or reordering
        ' boxes in the XAML requires changing the matching argument here.
        Problema_Box3.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box4)
    End Sub

    ''' <summary>
    ''' Fourth box of the reported-problem chain. Its successor, Box5, is only reached through this
    ''' call.
    ''' </summary>
    Private Sub Problema_Box4_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box4.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box4, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Worked case: with a limit of 100, a fourth line already at 100 characters is the
        ' situation in which Box5 is meant to take the rest.
        Problema_Box4.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box5)
    End Sub

    ''' <summary>
    ''' Fifth box. Permission is checked before any length handling, just as in the earlier boxes.
    ''' </summary>
    Private Sub Problema_Box5_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box5.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box5, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Box6 is named as the next box; the limit is the controller's single value, shared by all
        ' thirty boxes.
        Problema_Box5.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box6)
    End Sub

    ''' <summary>
    ''' Sixth box of the reported-problem chain.
    ''' </summary>
    Private Sub Problema_Box6_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box6.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box6, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Forwards to Box7 using the same cast controller path; a controller of another type would
        ' fail here, not at the permission check.
        Problema_Box6.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box7)
    End Sub

    ''' <summary>
    ''' Seventh box of the reported-problem chain.
    ''' </summary>
    Private Sub Problema_Box7_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box7.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box7, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Box8 is the successor in the chain.
        Problema_Box7.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box8)
    End Sub

    ''' <summary>
    ''' Eighth box of the reported-problem chain.
    ''' </summary>
    Private Sub Problema_Box8_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box8.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box8, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Box9 is the successor, the last box that still has one after it.
        Problema_Box8.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box9)
    End Sub

    ''' <summary>
    ''' Ninth box, the last one of this chain that forwards text.
    ''' </summary>
    Private Sub Problema_Box9_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box9.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box9, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If

        ' Box10 is the final target, so text from earlier boxes can reach at most ten boxes in
        ' this chain.
        Problema_Box9.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box10)
    End Sub

    ''' <summary>
    ''' Last box of the reported-problem chain. There is no Box11, so once the permission check
    ''' passes, nothing else runs and text typed here is not passed on.
    ''' </summary>
    Private Sub Problema_Box10_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box10.PreviewTextInput

        ' Even with no successor, the permission check still applies, so a denied user cannot type
        ' into the final box either.
        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_RELATADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema relatado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Box10, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If

    End Sub

    ''' <summary>
    ''' End of the problem-found chain. It is declared before Box1, but declaration order has no
    ''' effect on which event it handles. Having no successor, it only enforces
    ''' PODE_ALTERAR_PROBLEMA_ENCONTRADO.
    ''' </summary>
    Private Sub Problema_Encontrado_Box10_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box10.PreviewTextInput

        ' This chain reads a separate flag from the reported problem, so a user may be allowed to
        ' edit one chain and blocked in the other.
        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            ' The warning wording differs from the reported-problem chain only in naming the
            ' problem found.
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box10, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If

    End Sub

    ''' <summary>
    ''' First box of the problem-found chain, with the same two outcomes: deny with a dialog and a
    ''' handled event, or forward with the limit and Box2.
    ''' </summary>
    Private Sub Problema_Encontrado_Box1_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box1.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box1, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' The limit is the same Tamanho_Maximo_Campos_String used by the reported-problem chain.
        ' The successor stays inside this chain, Problema_Encontrado_Box2, never a Problema_Box.
        Problema_Encontrado_Box1.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Encontrado_Box2)
    End Sub

    ''' <summary>
    ''' Second box of the problem-found chain.
    ''' </summary>
    Private Sub Problema_Encontrado_Box2_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box2.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box2, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If

        ' Successor is Problema_Encontrado_Box3, following the k to k+1 pairing.
        Problema_Encontrado_Box2.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Encontrado_Box3)
    End Sub

    ''' <summary>
    ''' Third box of the problem-found chain.
    ''' </summary>
    Private Sub Problema_Encontrado_Box3_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box3.PreviewTextInput
        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box3, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If

        ' Passes on to Problema_Encontrado_Box4.
        Problema_Encontrado_Box3.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Encontrado_Box4)
    End Sub

    ''' <summary>
    ''' Fourth box of the problem-found chain.
    ''' </summary>
    Private Sub Problema_Encontrado_Box4_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box4.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box4, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Passes on to Problema_Encontrado_Box5.
        Problema_Encontrado_Box4.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Encontrado_Box5)
    End Sub

    ''' <summary>
    ''' Fifth box of the problem-found chain.
    ''' </summary>
    Private Sub Problema_Encontrado_Box5_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box5.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box5, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Passes on to Problema_Encontrado_Box6.
        Problema_Encontrado_Box5.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Encontrado_Box6)
    End Sub

    ''' <summary>
    ''' Sixth box of the problem-found chain.
    ''' </summary>
    Private Sub Problema_Encontrado_Box6_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box6.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box6, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Passes on to Problema_Encontrado_Box7.
        Problema_Encontrado_Box6.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Encontrado_Box7)
    End Sub

    ''' <summary>
    ''' Seventh box of the problem-found chain.
    ''' </summary>
    Private Sub Problema_Encontrado_Box7_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box7.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box7, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Passes on to Problema_Encontrado_Box8.
        Problema_Encontrado_Box7.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Encontrado_Box8)
    End Sub


    ''' <summary>
    ''' Eighth box of the problem-found chain.
    ''' </summary>
    Private Sub Problema_Encontrado_Box8_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box8.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box8, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Passes on to Problema_Encontrado_Box9.
        Problema_Encontrado_Box8.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Encontrado_Box9)
    End Sub

    ''' <summary>
    ''' Ninth box, the last one of the problem-found chain that forwards text.
    ''' </summary>
    Private Sub Problema_Encontrado_Box9_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Encontrado_Box9.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_PROBLEMA_ENCONTRADO Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o problema encontrado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Problema_Encontrado_Box9, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If

        ' Problema_Encontrado_Box10 is the final target, and its own handler passes nothing
        ' further.
        Problema_Encontrado_Box9.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Encontrado_Box10)
    End Sub

    ''' <summary>
    ''' First box of the third chain, guarded by PODE_ALTERAR_SERVICOS_EXECUTADOS. Its warning
    ''' refers to the service executed instead of a problem.
    ''' </summary>
    Private Sub Servico_Realizado_Box1_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box1.PreviewTextInput

        ' A third independent flag, so editing performed services can be granted or denied apart
        ' from both problem chains.
        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box1, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Forwards to Servico_Realizado_Box2 with the same shared limit and the same requirement
        ' on the controller's type.
        Servico_Realizado_Box1.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Servico_Realizado_Box2)
    End Sub

    ''' <summary>
    ''' Second box of the service-performed chain.
    ''' </summary>
    Private Sub Servico_Realizado_Box2_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box2.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box2, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Successor is Servico_Realizado_Box3.
        Servico_Realizado_Box2.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Servico_Realizado_Box3)
    End Sub

    ''' <summary>
    ''' Third box of the service-performed chain.
    ''' </summary>
    Private Sub Servico_Realizado_Box3_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box3.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box3, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Successor is Servico_Realizado_Box4.
        Servico_Realizado_Box3.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Servico_Realizado_Box4)
    End Sub

    ''' <summary>
    ''' Fourth box of the service-performed chain.
    ''' </summary>
    Private Sub Servico_Realizado_Box4_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box4.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box4, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Successor is Servico_Realizado_Box5.
        Servico_Realizado_Box4.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Servico_Realizado_Box5)
    End Sub

    ''' <summary>
    ''' Fifth box of the service-performed chain.
    ''' </summary>
    Private Sub Servico_Realizado_Box5_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box5.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box5, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Successor is Servico_Realizado_Box6.
        Servico_Realizado_Box5.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Servico_Realizado_Box6)
    End Sub

    ''' <summary>
    ''' Sixth box of the service-performed chain.
    ''' </summary>
    Private Sub Servico_Realizado_Box6_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box6.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box6, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Successor is Servico_Realizado_Box7.
        Servico_Realizado_Box6.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Servico_Realizado_Box7)
    End Sub

    ''' <summary>
    ''' Seventh box of the service-performed chain.
    ''' </summary>
    Private Sub Servico_Realizado_Box7_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box7.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box7, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Successor is Servico_Realizado_Box8.
        Servico_Realizado_Box7.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Servico_Realizado_Box8)
    End Sub

    ''' <summary>
    ''' Eighth box of the service-performed chain.
    ''' </summary>
    Private Sub Servico_Realizado_Box8_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box8.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box8, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Successor is Servico_Realizado_Box9.
        Servico_Realizado_Box8.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Servico_Realizado_Box9)
    End Sub

    ''' <summary>
    ''' Ninth box, the last one of the service-performed chain that forwards text.
    ''' </summary>
    Private Sub Servico_Realizado_Box9_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box9.PreviewTextInput

        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box9, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If
        ' Servico_Realizado_Box10 is the final target of this chain.
        Servico_Realizado_Box9.Transfere_Texto_Tamanho_Maximo((CType(Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico)).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Servico_Realizado_Box10)
    End Sub

    ''' <summary>
    ''' Last box of the service-performed chain. Like the other two chain ends, it only enforces the
    ''' permission and forwards nothing.
    ''' </summary>
    Private Sub Servico_Realizado_Box10_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Servico_Realizado_Box10.PreviewTextInput

        ' Denial follows the same path as every other box: warning dialog, handled event, early
        ' return.
        If Not Tela_Pai.Controlador.Controlador_Permissoes.PODE_ALTERAR_SERVICOS_EXECUTADOS Then
            Dim mensagem = "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar o serviço executado."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Minimo, Nothing, Servico_Realizado_Box10, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
            Return
        End If

    End Sub

End Class
