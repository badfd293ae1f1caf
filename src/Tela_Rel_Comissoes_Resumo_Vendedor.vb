' Prints the commission summary by salesperson: it shows a wait overlay, awaits the controller's
' search, and writes a log entry once that search returns. Validation exceptions from the
' controller carry a field name, which maps the error back to the branch, start date or end date
' input so the dialog can return focus there.
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Classes.Fachada
Imports S9_Funcoes
Imports S9_Classe_Dados.Nfe
Imports S9_Classe_Dados.Pessoas
Imports S9_Classe_Dados.Utilitarios
Imports S9_Classe_Dados.Estoque
Imports S9_Classe_Dados.Financeiro
Imports S9_Classe_Dados.Cadastros
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports S9_Classes
Imports S9_Classe_Dados.Gerencial
Imports S9_Classe_Dados.Utilitarios.S9_Layouts
Imports S9_Classe_Dados.Utilitarios.S9_Modulos_Sistema
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRioControls


Partial Public Class Tela_Rel_Comissoes_Resumo_Vendedor
    Inherits JaltaRioTela_Acoplavel


    ''' <summary>
    ''' Declared Async Sub so it can serve as an event handler; no caller can await it, so every
    ''' failure must be handled inside the Try block.
    ''' </summary>
    Private Async Sub EXECUTAR_IMPRESSAO(ByVal Sender As Object, ByVal e As System.EventArgs)

        Try
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, Desabilita_Tela:=True, Duracao_Animacao:=300, Delay_Animacao:=0, Habilita_Tela:=True)

            Await Controlador.Pesquisar()

            ' Reached only when Pesquisar completes without throwing, so a rejected search is
            ' never logged as printed.
            Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Heranca, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_RelComissoesResumoVendedor, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.OUTROS, "Imprimiu relatório")

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Each matched field gets its error text on the input itself, a modal dialog that
            ' returns focus to that input, and the overlay hidden without the drop animation.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Text_Filial.Mensagem_Erro = ex.Message
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Medio, Controle_Foco_Ao_Concluir:=Text_Filial)
                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera, Delay_Animacao:=0, Animacao_Drop:=False)
                Case "Data Inicial"
                    Data_Inicio.Mensagem_Erro = ex.Message
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Medio, Controle_Foco_Ao_Concluir:=Data_Inicio)
                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera, Delay_Animacao:=0, Animacao_Drop:=False)
                Case "Data Final"
                    Data_Fim.Mensagem_Erro = ex.Message
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Medio, Controle_Foco_Ao_Concluir:=Data_Fim)
                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera, Delay_Animacao:=0, Animacao_Drop:=False)
            End Select

        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                ' An access problem on the branch is only shown in the dialog; unlike a blank
                ' branch, no error text is set on Text_Filial.
                Case "Filial Acesso"
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Medio, Controle_Foco_Ao_Concluir:=Text_Filial)
                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera, Delay_Animacao:=0, Animacao_Drop:=False)
            End Select

        Catch ex As Exception
            ' This catch has to stay after the two validation catches, because VB takes the first
            ' matching Catch and every exception derives from Exception.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Medio, Controle_Foco_Ao_Concluir:=Text_Filial)
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, Delay_Animacao:=0, Animacao_Drop:=False)

        End Try
    End Sub


End Class
