' A user control inside a parent Tela_Caixas screen that lets the user pick a supervisor employee
' and another caixa, opens two help popups, and reacts to the send options. The supervisor lookup
' opens an employee search, and its Terminou_Pesquisa event copies the chosen employee into the
' parent controller's supervisor detail. The caixa lookup goes through the parent controller's own
' detail selector. Every handler reaches the parent through Tela_Pai, so the control only works
' while it sits under a Tela_Caixas in the visual tree.
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Classes

Public Class UC_Caixas_Sangria
    ''' <summary>
    ''' Declared WithEvents so that Terminou_Pesquisa is handled below; a new instance replaces it
    ''' on each lupa click, and the handler then follows the new instance.
    ''' </summary>
    Private WithEvents _Funcionario As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#Region " Tela "

    Private _Tela_Pai As Tela_Caixas
    ''' <summary>
    ''' Searches the visual tree for the ancestor on first use and caches it; while the cached value
    ''' is Nothing, each access searches again.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Caixas
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixas)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

#End Region

#Region " Supervisor "

    Private Sub Busca_Supervisor_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Supervisor.Clicou_Lupa
        ' A fresh search window is built on every click instead of reusing the previous one.
        _Funcionario = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                "", "", "Nome",
                                                                New Tela_Funcionarios_Busca_Filtro,
                                                                Nothing, Nothing, False, False, Nothing, "",
                                                                "Últimos Acessados",
                                                                Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas,
                                                                New Classe_Funcionarios(False, False),
                                                                Nothing, Nothing, "", Nothing)
        ' Photos are searched only while the complete template is the active one; switching to the
        ' simple or medium template turns them off.
        AddHandler _Funcionario.Alterou_Template, _
            Sub(send As Object, Nome_Template As String)
                _Funcionario.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
            End Sub
        ' Limits the search to active employees only, showing 3 records per page.
        With _Funcionario.Controlador.Controlador_Filtro
            .Registros_Pagina = 3
            .Inativo = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
        End With
        _Funcionario.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Supervisor, Busca_Supervisor.Text, New Thickness(30, 25, 30, 25), Busca_Supervisor, False, True, True, True, True)
    End Sub

    Private Sub Envia_Supervisor_Click(sender As Object, e As RoutedEventArgs) Handles Envia_Supervisor.Click
        ' Clicking the supervisor send option clears any warning or error left on the supervisor
        ' search box.
        Busca_Supervisor.Mensagem_Atencao = ""
        Busca_Supervisor.Mensagem_Erro = ""
    End Sub

    Private Sub _Funcionario_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Funcionario.Terminou_Pesquisa
        ' Nothing ends the search without changes, and so does a cancelled search even if it
        ' carries an entity.
        If Entidade_Selecionada IsNot Nothing Then
            If Cancelado Then Return
            ' The three values are written while Desabilita_Buscas is True, and it is set back to
            ' False afterward. Ordem becomes the saved value, Codigo the key and Apelido the shown
            ' text.
            Tela_Pai.Controlador.Detalhe_Funcionario_Supervisor.Desabilita_Buscas = True
            Tela_Pai.Controlador.Detalhe_Funcionario_Supervisor.Valor_Salvar = Entidade_Selecionada.Ordem
            Tela_Pai.Controlador.Detalhe_Funcionario_Supervisor.Valor_Chave = Entidade_Selecionada.Codigo
            Tela_Pai.Controlador.Detalhe_Funcionario_Supervisor.Valor_Detalhe = Entidade_Selecionada.Apelido
            Tela_Pai.Controlador.Detalhe_Funcionario_Supervisor.Desabilita_Buscas = False
        End If
    End Sub

    Private dem As Ajuda_Valor_Minimo
    Private Sub B_Ajuda_Valor_Minimo_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Valor_Minimo.MouseUp
        ' A new popup is created only when none exists or the last one is closed, so clicking
        ' again while it is open does nothing.
        If dem Is Nothing OrElse dem.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            dem = New Ajuda_Valor_Minimo
            dem.Mostrar(Me, B_Ajuda_Valor_Minimo, Nothing)
        End If
    End Sub

#End Region

#Region " Caixas "

    Private Sub Busca_Caixa_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Caixa.Clicou_Lupa
        ' The filter drops the record whose Codigo equals the current Linha's, so a caixa cannot
        ' pick itself.
        Tela_Pai.Controlador.Detalhe_Caixa_Sangria.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca",
                                                              Busca_Caixa_Nome,
                                                              Nothing, Busca_Caixa.Text,
                                                              Function(F) F.Codigo <> Tela_Pai.Controlador.Linha.Codigo,
                                                              Nothing, Nothing, "", Nothing, Nothing,
                                                              New Thickness(200, 70, 200, 70), Busca_Caixa,
                                                              False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private den As Ajuda_Valor_Alerta
    ''' <summary>
    ''' Same pattern as the minimum-value help: a closed or missing popup is replaced, and an open
    ''' one is left as is.
    ''' </summary>
    Private Sub B_Ajuda_Valor_Alerta_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Valor_Alerta.MouseUp
        If den Is Nothing OrElse den.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            den = New Ajuda_Valor_Alerta
            den.Mostrar(Me, B_Ajuda_Valor_Alerta, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Unchecking either send option calls the same controller method.
    ''' </summary>
    Private Sub Envia_Operador_Unchecked(sender As Object, e As RoutedEventArgs) Handles Envia_Operador.Unchecked
        Tela_Pai.Controlador.Desmarcou_Opcoes_Envio()
    End Sub

    Private Sub Envia_Supervisor_Unchecked(sender As Object, e As RoutedEventArgs) Handles Envia_Supervisor.Unchecked
        Tela_Pai.Controlador.Desmarcou_Opcoes_Envio()
    End Sub

#End Region

End Class
