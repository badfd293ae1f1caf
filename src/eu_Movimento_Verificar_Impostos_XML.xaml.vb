' Click handlers on the tax-verification panels of an imported item copy one tax code from the
' current item to all products. Each handler reads its Movimento_Item_Entrada from DataContext and
' asks for confirmation in a modal dialog hosted on the grids of the screen two levels up. Only on
' "Sim" does it pass the item's value to the matching Copiar method of the item controller. The
' ICMS, IPI and PIS/COFINS handlers take the CST from the database row. The two CFOP handlers
' convert the saved value of a CFOP detail to Integer.
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Partial Public Class UC_Movimento_Verificar_Impostos_XML_ICMS
    Inherits UserControl

    ''' <summary>
    ''' Handles a mouse click on the ICMS copy control and awaits the dialog without blocking the UI
    ''' thread.
    ''' </summary>
    Private Async Sub Copiar_CST_ICMS_Para_Todos(sender As Object, e As MouseButtonEventArgs)

        ' TryCast gives Nothing when the panel is not bound to an entry item, for example while
        ' DataContext is unset, so the handler leaves without showing anything.
        Dim Item_Entrada = TryCast(Me.DataContext, Movimento_Item_Entrada)
        If Item_Entrada Is Nothing Then Exit Sub

        ' The dialog goes on Tela_Raiz and Tela_Em_Si of the grandparent screen, so the parent
        ' chain must be set before a click. The two button captions are paired in order with the
        ' two style names, and "Não" is passed as the default. Copiar_CST_Para_Todos, a member of
        ' this control, is also passed in.
        Dim resultado = Await Dialogo.ExibirAsync(Me.Tela_Pai.Tela_Pai.Tela_Raiz,
                                                  Me.Tela_Pai.Tela_Pai.Tela_Em_Si,
                                                  "Atenção",
                                                  "Tem certeza que deseja copiar o CST ICMS para todos os produtos?",
                                                  New String() {"Sim", "Não"},
                                                  New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                  False,
                                                  "Não",
                                                  S9_Funcoes.Tamanhos_Dialogo_Modal.Normal,
                                                  Nothing, Me.Copiar_CST_Para_Todos,
                                                  "", TextAlignment.Center, False, True, False)

        ' The comparison is exact text against the caption passed above, so renaming a button must
        ' change both places. Any other result, including "Não", leaves every product untouched.
        If resultado.Botao_Selecionado = "Sim" Then
            ' Read after the dialog closes, so the copy uses whatever value the row holds at the
            ' moment of confirmation.
            Dim cst_ICMS = Item_Entrada.Linha_Banco_Dados.ICMS_CST_CSOSN
            Item_Entrada.Controlador_Movimento_Item.Copiar_CST_ICMS(cst_ICMS)
        End If

    End Sub

End Class

Partial Public Class UC_Movimento_Verificar_Impostos_XML_IPI
    Inherits UserControl

    ''' <summary>
    ''' Same flow as the ICMS handler, but the IPI code is copied.
    ''' </summary>
    Private Async Sub Copiar_CST_IPI_Para_Todos(sender As Object, e As MouseButtonEventArgs)

        Dim Item_Entrada = TryCast(Me.DataContext, Movimento_Item_Entrada)
        If Item_Entrada Is Nothing Then Exit Sub

        Dim resultado = Await Dialogo.ExibirAsync(Me.Tela_Pai.Tela_Pai.Tela_Raiz,
                                                  Me.Tela_Pai.Tela_Pai.Tela_Em_Si,
                                                  "Atenção",
                                                  "Tem certeza que deseja copiar o CST IPI para todos os produtos?",
                                                  New String() {"Sim", "Não"},
                                                  New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                  False,
                                                  "Não",
                                                  S9_Funcoes.Tamanhos_Dialogo_Modal.Normal,
                                                  Nothing, Me.Copiar_CST_Para_Todos,
                                                  "", TextAlignment.Center, False, True, False)

        If resultado.Botao_Selecionado = "Sim" Then
            ' The IPI CST comes from the database row, like the ICMS code.
            Dim cst_ipi = Item_Entrada.Linha_Banco_Dados.IPI_CST
            Item_Entrada.Controlador_Movimento_Item.Copiar_CST_IPI(cst_ipi)
        End If
    End Sub

End Class

Partial Public Class UC_Movimento_Verificar_Impostos_XML_Outros
    Inherits UserControl

    ''' <summary>
    ''' This handler and the service one share the dialog text and the Copiar_Para_Todos_CFOP_NF
    ''' argument. They differ only in which CFOP detail they read and which controller method
    ''' receives it.
    ''' </summary>
    Private Async Sub Copiar_CFOP_Prod_NF_Para_Todos(sender As Object, e As MouseButtonEventArgs)

        Dim Item_Entrada = TryCast(Me.DataContext, Movimento_Item_Entrada)
        If Item_Entrada Is Nothing Then Exit Sub

        Dim resultado = Await Dialogo.ExibirAsync(Me.Tela_Pai.Tela_Pai.Tela_Raiz,
                                                  Me.Tela_Pai.Tela_Pai.Tela_Em_Si,
                                                  "Atenção",
                                                  "Tem certeza se deseja copiar o CFOP para todos os produtos?",
                                                  New String() {"Sim", "Não"},
                                                  New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                  False,
                                                  "Não",
                                                  S9_Funcoes.Tamanhos_Dialogo_Modal.Normal,
                                                  Nothing, Me.Copiar_Para_Todos_CFOP_NF,
                                                  "", TextAlignment.Center, False, True, False)

        If resultado.Botao_Selecionado = "Sim" Then
            ' CInt turns the saved value into Integer, so a saved "5102" reaches the controller as
            ' 5102.
            Dim CFOP = CInt(Item_Entrada.Detalhe_CFOP_Prod_NF.Valor_Salvar)
            Item_Entrada.Controlador_Movimento_Item.Copiar_CFOP_Prod_NF(CFOP)
        End If

    End Sub

    Private Async Sub Copiar_CFOP_Serv_NF_Para_Todos(sender As Object, e As MouseButtonEventArgs)

        Dim Item_Entrada = TryCast(Me.DataContext, Movimento_Item_Entrada)
        If Item_Entrada Is Nothing Then Exit Sub

        Dim resultado = Await Dialogo.ExibirAsync(Me.Tela_Pai.Tela_Pai.Tela_Raiz,
                                                  Me.Tela_Pai.Tela_Pai.Tela_Em_Si,
                                                  "Atenção",
                                                  "Tem certeza se deseja copiar o CFOP para todos os produtos?",
                                                  New String() {"Sim", "Não"},
                                                  New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                  False,
                                                  "Não",
                                                  S9_Funcoes.Tamanhos_Dialogo_Modal.Normal,
                                                  Nothing, Me.Copiar_Para_Todos_CFOP_NF,
                                                  "", TextAlignment.Center, False, True, False)

        If resultado.Botao_Selecionado = "Sim" Then
            ' Same conversion as for the product CFOP, but read from the service CFOP detail.
            Dim CFOP = CInt(Item_Entrada.Detalhe_CFOP_Serv_NF.Valor_Salvar)
            Item_Entrada.Controlador_Movimento_Item.Copiar_CFOP_Serv_NF(CFOP)
        End If

    End Sub


End Class

Partial Public Class UC_Movimento_Verificar_Impostos_XML_PIS_COFINS
    Inherits UserControl

    ''' <summary>
    ''' Same confirmation flow as ICMS and IPI, reusing the Copiar_CST_Para_Todos argument.
    ''' </summary>
    Private Async Sub Copiar_CST_PIS_COFINS_Para_Todos(sender As Object, e As MouseButtonEventArgs)

        Dim Item_Entrada = TryCast(Me.DataContext, Movimento_Item_Entrada)
        If Item_Entrada Is Nothing Then Exit Sub

        Dim resultado = Await Dialogo.ExibirAsync(Me.Tela_Pai.Tela_Pai.Tela_Raiz,
                                                  Me.Tela_Pai.Tela_Pai.Tela_Em_Si,
                                                  "Atenção",
                                                  "Tem certeza que deseja copiar o CST PIS/COFINS para todos os produtos?",
                                                  New String() {"Sim", "Não"},
                                                  New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                  False,
                                                  "Não",
                                                  S9_Funcoes.Tamanhos_Dialogo_Modal.Normal,
                                                  Nothing, Me.Copiar_CST_Para_Todos,
                                                  "", TextAlignment.Center, False, True, False)

        If resultado.Botao_Selecionado = "Sim" Then
            ' A single field, PIS_COFINS_CST, supplies the one code handed to the controller for
            ' both taxes.
            Dim cst_PIS_COFINS = Item_Entrada.Linha_Banco_Dados.PIS_COFINS_CST
            Item_Entrada.Controlador_Movimento_Item.Copiar_CST_PIS_COFINS(cst_PIS_COFINS)
        End If

    End Sub

End Class
