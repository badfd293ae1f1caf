' Opens a detail screen matching the origin of a clicked step. The event item's Tela_Origem code
' is compared with the Ler_Codigo value of each origin enum member. The step's Ordem_Conta is
' passed to the chosen link screen, which is shown through Exibir_Tela with Tela_Raiz and
' Tela_Em_Si. An origin code matching no case opens nothing.
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Recursos.FuncoesTelas


Partial Public Class UC_Cobranca_Manutencao_Lista_Demais_Contas

    ''' <summary>
    ''' Has no Handles clause, so it runs only where it is attached as a handler for the click
    ''' event.
    ''' </summary>
    Public Sub Origem_Click(Sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)

        ' CType throws if e.Item is some other type, and a Nothing item fails at the first member
        ' access.
        With CType(e.Item, S9_Classe_Dados.View_Financeiro_Cobranca_Passos)
            Select Case .Tela_Origem
                ' Cases are tested in order and the first match wins. These six origins all open
                ' the general accounts link screen.
                Case Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Contas_Receber),
                     Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Contas_Pagar),
                     Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Contas_Outros),
                     Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Contas_Condominio),
                     Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Excessao_Contas_Pagar_Pessoal),
                     Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Multiplas_Contas)

                    Dim Objeto1 As New Tela_Link_Financeiro_Contas(.Ordem_Conta, True, False, False, False)
                    Exibir_Tela(Objeto1, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                Case Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Origem_Caixa)

                    Dim Objeto2 As New Tela_Link_Caixa(.Ordem_Conta, False)
                    Exibir_Tela(Objeto2, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                Case Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Origem_Movimento)

                    Dim Objeto3 As New Tela_Link_Movimento(.Ordem_Conta, True, True)
                    ' Styles from this control's own Resources are applied before display,
                    ' restyling the movement screen's border, header strip and name buttons.
                    Objeto3.Borda_Externa.Style = Resources("Estilo_Borda_Externa_Financeiro")
                    Objeto3.Faixa_Separa_Cabecalho.Style = Resources("Estilo_Faixa_Separa_Cabecalho_Escritorio")
                    Objeto3.B_Nome_Cliente.Style = Resources("B_Link")
                    Objeto3.B_Nome_Filial.Style = Resources("B_Link")
                    Objeto3.B_Nome_Vendedor_1.Style = Resources("B_Link")
                    Objeto3.B_Nome_Vendedor_2.Style = Resources("B_Link")
                    Objeto3.B_Nome_Comissionado.Style = Resources("B_Link")
                    Exibir_Tela(Objeto3, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                ' Both credit-related origins open the customer credit screen.
                Case Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Contas_Receber_Credito),
                     Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Limite_De_Credito)

                    Dim Objeto4 As New Tela_Link_Credito_Cliente(.Ordem_Conta, True, True)
                    Exibir_Tela(Objeto4, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                ' Notebook and receivable accounts share the notebook link screen.
                Case Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Contas_Caderno),
                     Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Contas_A_Receber)

                    Dim Objeto5 As New Tela_Link_Conta_Caderno(.Ordem_Conta, True)
                    Exibir_Tela(Objeto5, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            End Select
        End With


    End Sub

End Class
