' Keeps fields that the parent configuration marks as required from being hidden in a
' client/supplier field-visibility panel. Each handler runs when its "show" checkbox is unchecked
' and reads the matching OBRIGATORIO_ flag (and, for CNPJ and CPF, a CLIENTE_PROIBE_ flag) from
' Tela_Pai.Configuracao. When a flag is set, the handler passes a warning to
' S9_Funcoes.Dialogo.Exibir, ticks the box again and marks the event handled. Every handler relies
' on Tela_Pai, which finds the enclosing Cli_For_Configuracoes once and caches it for all later
' calls.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class UC_Cli_For_Configuracoes_Campos_Mostrar

    ''' <summary>
    ''' Cache for Tela_Pai; it stays Nothing until the first successful lookup.
    ''' </summary>
    Private czp As Cli_For_Configuracoes

    ''' <summary>
    ''' Lazily finds the enclosing Cli_For_Configuracoes. If the lookup returns Nothing, nothing is
    ''' cached and the search runs again on the next access. The handlers below dereference the
    ''' result without checking it, so this control must sit under a Cli_For_Configuracoes before
    ''' any checkbox is unchecked.
    ''' </summary>
    ReadOnly Property Tela_Pai As Cli_For_Configuracoes

        Get

            If czp Is Nothing Then

                ' The empty second argument leaves that optional parameter at its default.
                czp = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Cli_For_Configuracoes)(Me,)

            End If

            Return czp

        End Get

    End Property

    ''' <summary>
    ''' RG rule: hiding is blocked only when OBRIGATORIO_RG is True; otherwise the uncheck goes
    ''' through untouched.
    ''' </summary>
    Private Sub Mostrar_RG_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_RG.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_RG = True Then

            ' Tela_Raiz and Tela_Em_Si come from the parent screen, and the checkbox that
            ' triggered the warning is passed as the last argument.
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                   "Atenção", "O campo 'RG' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_RG)

            ' Undoes the user's uncheck, so the field stays visible whatever the user clicked.
            ' Setting IsChecked raises Checked, not Unchecked, so this handler does not run again.
            Mostrar_RG.IsChecked = True
            ' Stops the bubbling Unchecked event here, so handlers further up the tree that ignore
            ' handled events never see the rejected uncheck.
            e.Handled = True

        End If

    End Sub

    Private Sub Mostrar_CNPJ_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_CNPJ.Unchecked

        ' Comparison binds tighter than Or, so this reads OBRIGATORIO_CNPJ Or
        ' (CLIENTE_PROIBE_CNPJ_ERRADO = True). Either flag alone blocks hiding. For example, a
        ' field that is not required but has the prohibit flag set still cannot be hidden, and the
        ' user gets the same "obrigatório" message.
        If Tela_Pai.Configuracao.OBRIGATORIO_CNPJ Or Tela_Pai.Configuracao.CLIENTE_PROIBE_CNPJ_ERRADO = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                  "Atenção", "O campo 'CNPJ' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_CNPJ)

            Mostrar_CNPJ.IsChecked = True
            e.Handled = True

        End If

    End Sub

    Private Sub Mostrar_CPF_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_CPF.Unchecked

        ' Same two-flag rule as CNPJ: CPF stays visible if it is required or if
        ' CLIENTE_PROIBE_CPF_ERRADO is set.
        If Tela_Pai.Configuracao.OBRIGATORIO_CPF Or Tela_Pai.Configuracao.CLIENTE_PROIBE_CPF_ERRADO = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                  "Atenção", "O campo 'CPF' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_CPF)

            Mostrar_CPF.IsChecked = True
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Guards the main address only. Delivery address has its own flag in the next handler.
    ''' </summary>
    Private Sub Mostrar_Endereco_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_Endereco.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_ENDERECO = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Endereço' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_Endereco)

            Mostrar_Endereco.IsChecked = True
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Reads OBRIGATORIO_ENDERECO_ENTREGA, so the delivery address can be required independently of
    ''' the main address.
    ''' </summary>
    Private Sub Mostrar_Endereco_Entrega_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_Endereco_Entrega.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_ENDERECO_ENTREGA = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Endereço' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_Endereco_Entrega)

            Mostrar_Endereco_Entrega.IsChecked = True
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Unlike the Mostrar_ handlers, this checkbox is named Adicionais_ClasseCliente, but it
    ''' follows the same revert-and-handle pattern on OBRIGATORIO_CLASSE_CLIENTE.
    ''' </summary>
    Private Sub Adicionais_ClasseCliente_Unchecked(sender As Object, e As RoutedEventArgs) Handles Adicionais_ClasseCliente.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_CLASSE_CLIENTE = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Classe' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Adicionais_ClasseCliente)

            Adicionais_ClasseCliente.IsChecked = True
            e.Handled = True

        End If

    End Sub

    Private Sub Mostrar_Fantasia_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_Fantasia.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_FANTASIA = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Fantasia' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_Fantasia)

            Mostrar_Fantasia.IsChecked = True
            e.Handled = True

        End If
    End Sub

    Private Sub Mostrar_Complemento_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_Complemento.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_COMPLEMENTO = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Complemento' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_Complemento)

            Mostrar_Complemento.IsChecked = True
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' City and state share one checkbox, Mostrar_CidadeEstado, and one flag,
    ''' OBRIGATORIO_CIDADE_ESTADO. When the flag is True the first branch fires with the 'Cidade'
    ''' message and ends the If.
    ''' </summary>
    Private Sub Mostrar_Cidade_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_CidadeEstado.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_CIDADE_ESTADO = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Cidade' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_CidadeEstado)

            Mostrar_CidadeEstado.IsChecked = True
            e.Handled = True

        ElseIf Tela_Pai.Configuracao.OBRIGATORIO_CIDADE_ESTADO = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Estado' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_CidadeEstado)

            Mostrar_CidadeEstado.IsChecked = True
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Country follows the single-flag rule through OBRIGATORIO_PAIS.
    ''' </summary>
    Private Sub Mostrar_Pais_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_Pais.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_PAIS = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'País' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_Pais)

            Mostrar_Pais.IsChecked = True
            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Fax follows the single-flag rule through OBRIGATORIO_FAX.
    ''' </summary>
    Private Sub Mostrar_Fax_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_Fax.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_FAX = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Fax' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_Fax)

            Mostrar_Fax.IsChecked = True

            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' CEP follows the single-flag rule through OBRIGATORIO_CEP.
    ''' </summary>
    Private Sub Mostrar_CEP_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_CEP.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_CEP = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'CEP' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_CEP)

            Mostrar_CEP.IsChecked = True

            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Street number follows the single-flag rule through OBRIGATORIO_NUMERO.
    ''' </summary>
    Private Sub Mostrar_Numero_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_Numero.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_NUMERO = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Número' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_Numero)

            Mostrar_Numero.IsChecked = True

            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Neighbourhood follows the single-flag rule through OBRIGATORIO_BAIRRO.
    ''' </summary>
    Private Sub Mostrar_Bairro_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_Bairro.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_BAIRRO = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Bairro' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_Bairro)

            Mostrar_Bairro.IsChecked = True

            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' One flag, OBRIGATORIO_TELEFONES, covers all phone fields behind this single checkbox. To
    ''' guard a new field, add a handler with the same three steps in this order: dialog, IsChecked
    ''' = True, then e.Handled = True.
    ''' </summary>
    Private Sub Mostrar_Telefones_Unchecked(sender As Object, e As RoutedEventArgs) Handles Mostrar_Telefones.Unchecked

        If Tela_Pai.Configuracao.OBRIGATORIO_TELEFONES = True Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                "Atenção", "O campo 'Telefones' está configurado como obrigatório e não pode ser ocultado.", Nothing, Nothing, False, "", 1, Nothing, Mostrar_Telefones)

            Mostrar_Telefones.IsChecked = True

            e.Handled = True

        End If

    End Sub

End Class
