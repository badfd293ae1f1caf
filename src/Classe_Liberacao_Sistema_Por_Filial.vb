' Decides whether the current branch may use a menu item by validating and loading its release
' through a data controller. When validation reports an invalid release, it shows a release screen
' built on that same controller and validates again once the screen returns. The result is True on
' success, and False when the screen result is False or an error occurs, which is shown and
' logged.
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Classe_Dados.SQL
Imports S9_Classe_Dados

Public Class Classe_Liberacao_Sistema_Por_Filial

    Public Shared Function Validar_Liberacao_Por_Filial(ByVal Menu_Principal As JaltaRioControls.JaltaRioMenu_Principal,
                                       ByVal Submenu As JaltaRioControls.JaltaRioMenu_Principal_Item) As Boolean

        Dim Controldor_Dados = New S9_Classes.Classe_Liberacao_Por_Filial
        Dim Tela_Liberacao_Por_Filial As New Tela_Liberacao_Por_Filial(Controldor_Dados)

        Try

            ' A Liberacao_InvalidaException from this call or the load below goes to the release
            ' screen; any other exception goes to the general handler.
            Controldor_Dados.Validar_Liberacao(S9_Ambiente.Ambiente.Filial_Atual.Instancia.Codigo)

            Controldor_Dados.Carregar_Liberacao(S9_Ambiente.Ambiente.Filial_Atual.Instancia.Codigo)

        Catch ex As S9_Excecao.Excecoes.Gerais.Liberacao_InvalidaException

            Tela_Liberacao_Por_Filial.Configurar(Menu_Principal,
                                  Submenu,
                                  "Liberação Loja Exemplo",
                                  False)

            Menu_Principal.Desacoplar(Tela_Liberacao_Por_Filial)

            ' Read after Desacoplar returns; when False, access is refused without validating
            ' again.
            If Tela_Liberacao_Por_Filial.Resultado Then

                Try

                    ' Repeats the validation against the controller the screen was given; failure
                    ' here is shown over the release screen and logged. Exceptions from other
                    ' lines in this Catch block skip the sibling Catch and reach the caller.
                    Controldor_Dados.Validar_Liberacao(S9_Ambiente.Ambiente.Filial_Atual.Instancia.Codigo)


                Catch ex_v As Exception

                    Dialogo_Modal.Mostrar("Atenção",
                          "Ocorreu um erro e o sistema não pode continuar. Favor contatar o suporte técnico." & vbNewLine &
                          ex_v.Message,
                          Tela_Liberacao_Por_Filial)

                    Util.Log.Log.Escrever(ex_v)
                    Return False

                End Try

            Else

                Return False

            End If



        Catch ex_g As Exception

            Dialogo_Modal.Mostrar("Atenção",
                          "Ocorreu um erro e o sistema não pode continuar. Favor contatar o suporte técnico." & vbNewLine &
                          ex_g.Message,
                          Tela_Liberacao_Por_Filial)

            Util.Log.Log.Escrever(ex_g)
            Return False

        End Try

        Return True


    End Function


End Class
