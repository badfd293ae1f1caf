' Each class below extends a screen from S9_Telas and, when the screen raises Loaded, hides tabs,
' grids and stacks that the base screen shows. Most classes do this through their own private
' Tornar_Collapsed, which first replaces the element's Visibility binding and then sets Collapsed.
' The parameters screen also makes two fiscal elements visible and keeps the NFCe tab only when
' the environment says NFCe is emitted. The product filter screen hides its controls directly and
' resets the matching filter values on the parent's controller.
Imports System.Windows

''' <summary>
''' Declares no members, so it behaves exactly like Tela_Cli_For.
''' </summary>
Public Class Tela_Cli_For_Fiscal
    Inherits S9_Telas.Tela_Cli_For
End Class

Public Class Tela_Parametros_Filial_Fiscal
    Inherits S9_Telas.Tela_Parametros_Filial

    ''' <summary>
    ''' Runs after the base screen has built its tabs and user controls, so the elements named here
    ''' already exist when they are hidden.
    ''' </summary>
    Private Sub Tela_Parametros_Filial_Fiscal_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Tornar_Collapsed(UC_Geral.Stack_Login)

        Tornar_Collapsed(UC_Fiscal.Stack_Permitir_Efetivar_Pre_Venda)

        ' These two are assigned directly, without replacing their binding first, unlike the
        ' elements hidden through Tornar_Collapsed.
        UC_Fiscal.Grid_Exclusivo_Fiscal.Visibility = Windows.Visibility.Visible
        UC_Fiscal.B_Ajuda_Operacao_Estadual.Visibility = Windows.Visibility.Visible
        Tornar_Collapsed(UC_Fiscal.Stack_Utilizo_Outros_Sistemas)

        Tornar_Collapsed(Aba_Movimento)
        Tornar_Collapsed(Aba_Financeiro)

        Tornar_Collapsed(Aba_Feriados)
        Tornar_Collapsed(Aba_Impressao)

        ' The NFCe tab is left as the base screen set it when Emite_NFCe is True, and collapsed
        ' otherwise.
        If Not S9_Ambiente.Ambiente.Fiscal.Geral.Instancia.Emite_NFCe Then
            Tornar_Collapsed(Aba_NFCe)
        End If

    End Sub

    Private Sub Tornar_Collapsed(ByVal Elemento As FrameworkElement)
        ' Replaces whatever Visibility binding the base screen set up before the local value is
        ' written, so the old bound source no longer controls this element.
        Elemento.SetBinding(FrameworkElement.VisibilityProperty, CType(Nothing, String))
        Elemento.Visibility = Visibility.Collapsed
    End Sub

End Class

Public Class Tela_Funcionarios_Fiscal
    Inherits S9_Telas.Tela_Funcionarios

    Private Sub Tela_Funcionarios_Fiscal_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' The same pattern hides most of the employee screen's tabs, the e-mail settings grid
        ' inside UC_Adicionais and the options menu.
        Tornar_Collapsed(Aba_Pessoais)
        Tornar_Collapsed(Aba_Empresa)

        Tornar_Collapsed(Aba_Historico)
        Tornar_Collapsed(Aba_Historico)

        Tornar_Collapsed(UC_Adicionais.Grid_Configuracoes_Email)

        Tornar_Collapsed(Aba_Fotos)

        Tornar_Collapsed(Aba_Filiais)

        Tornar_Collapsed(Aba_Operacoes)

        Tornar_Collapsed(Aba_Tabelas)

        Tornar_Collapsed(Aba_Situacoes_OS)

        Tornar_Collapsed(Aba_Caixas)

        Tornar_Collapsed(Menu_Opcoes)

    End Sub

    Private Sub Tornar_Hidden(ByVal Elemento As FrameworkElement)
        Elemento.SetBinding(FrameworkElement.VisibilityProperty, CType(Nothing, String))
        Elemento.Visibility = Visibility.Hidden
    End Sub

    Private Sub Tornar_Collapsed(ByVal Elemento As FrameworkElement)
        Elemento.SetBinding(FrameworkElement.VisibilityProperty, CType(Nothing, String))
        Elemento.Visibility = Visibility.Collapsed
    End Sub

End Class

Public Class Tela_Configura_Preco_Fiscal
    Inherits S9_Telas.Tela_Configura_Preco


    Private Sub Tornar_Collapsed(ByVal Elemento As FrameworkElement)
        Elemento.SetBinding(FrameworkElement.VisibilityProperty, CType(Nothing, String))
        Elemento.Visibility = Visibility.Collapsed
    End Sub

    Private Sub Tela_Configura_Preco_Fiscal_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' The payment plan tab is the only element this subclass hides.
        Tornar_Collapsed(Aba_Plano_Pagamento)

    End Sub
End Class

Public Class Tela_Rel_Prod_Serv_Fiscal
    Inherits S9_Telas.Tela_Rel_Prod_Serv

    Private Sub Tela_Rel_Prod_Serv_Fiscal_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Hides filter grids inside the general and selections user controls, then the Impostos
        ' and Avancado sections of the screen itself.
        Tornar_Collapsed(Me.UC_Rel_Prod_Serv_Geral.Grid_Bloqueado_Movimento)
        Tornar_Collapsed(Me.UC_Rel_Prod_Serv_Geral.Grid_Bloqueado_Venda)
        Tornar_Collapsed(Me.UC_Rel_Prod_Serv_Geral.Grid_Codigos_Adicionais)

        Tornar_Collapsed(Me.UC_Rel_Prod_Serv_Selecoes.Grid_Familia)
        Tornar_Collapsed(Me.UC_Rel_Prod_Serv_Selecoes.Grid_Fornecedor)
        Tornar_Collapsed(Me.UC_Rel_Prod_Serv_Selecoes.Grid_Grupo)
        Tornar_Collapsed(Me.UC_Rel_Prod_Serv_Selecoes.Grid_Pesquisas)

        Tornar_Collapsed(Me.Impostos)
        Tornar_Collapsed(Me.Avancado)

    End Sub

    Private Sub Tornar_Collapsed(ByVal Elemento As FrameworkElement)
        Elemento.SetBinding(FrameworkElement.VisibilityProperty, CType(Nothing, String))
        Elemento.Visibility = Visibility.Collapsed
    End Sub

End Class

Public Class Tela_ProdServ_Busca_Filtro_Fiscal
    Inherits S9_Telas.Tela_ProdServ_Busca_Filtro

    Private Sub Tela_ProdServ_Busca_Filtro_Fiscal_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' These assignments set Visibility directly and do not replace any binding first, unlike
        ' Tornar_Collapsed in the other classes.
        Extra1.Visibility = Visibility.Collapsed
        Extra2.Visibility = Visibility.Collapsed
        Extra3.Visibility = Visibility.Collapsed
        Sit_Nao_Inclur_Listas.Visibility = Visibility.Collapsed
        Sit_Nao_Imprime_Etiqueta.Visibility = Visibility.Collapsed
        Stack_Sit_Complemento_Nome.Visibility = Visibility.Collapsed

        'BINDING ESTA NO CONTROLE DE OPTIONS. DEVO MANDAR LIMPAR A VARIAVEL
        Tela_Pai.Controlador.Controlador_Filtro.Ordem_Pesquisa1 = 0
        ' Zero and False are the values written for fields the user can no longer see, so the
        ' hidden options cannot keep filtering.
        Tela_Pai.Controlador.Controlador_Filtro.Ordem_Pesquisa2 = 0
        Tela_Pai.Controlador.Controlador_Filtro.Ordem_Pesquisa3 = 0
        Tela_Pai.Controlador.Controlador_Filtro.Sit_Nao_Incluir_Listas = False
        Tela_Pai.Controlador.Controlador_Filtro.Sit_Nao_Imprime_Etiqueta = False
        Tela_Pai.Controlador.Controlador_Filtro.Sit_Complemento_Nome = False
        ' The search stack is collapsed after the order values are cleared.
        Stack_Pesquisas.Visibility = Visibility.Collapsed
    End Sub

End Class
