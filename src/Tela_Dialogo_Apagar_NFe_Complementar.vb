Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' The deletion of the complementary NF-e on the screen: refused for an authorised note when the branch issues
''' fiscal documents; otherwise, once the user confirms, the note is deleted and a new one is started from the same
''' origin.
''' </summary>
Public Class Tela_Dialogo_Apagar_NFe_Complementar

    Public Shared Async Sub Iniciar_Tela_Dialogo_Apagar_Movimento_NFe_Complementar(Controlador As Classe_Movimento_NFe_Complementar, Tela_Raiz As Grid, Tela_Em_Si As Grid, Retorno_Foco As Control)
        If Controlador.Linha Is Nothing OrElse Controlador.Linha_Nova Then
            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma nota complementar gravada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Retorno_Foco)
            Exit Sub
        End If

        If Controlador.Controlador_Movimento_NFe.Acha1(Controlador.Linha.Ordem, Enumerador.Movimento.Identificacao_Documento.NFe) AndAlso
           Not String.IsNullOrWhiteSpace(Controlador.Controlador_Movimento_NFe.Linha.Protocolo_Autorizacao) AndAlso
           Ambiente.Filial_Atual.Instancia.Utilizo_Modulos_Fiscais Then
            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", "Por utilizar o sistema para emissão de Documentos Fiscais, esta função está desabilitada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Retorno_Foco)
            Exit Sub
        End If

        Dim Resultado As Dialogo_Concluido_EventArgs = Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", "Deseja realmente apagar a nota complementar selecionada?",
                                                                                 {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Padrao, Nothing, Retorno_Foco)
        If Resultado Is Nothing OrElse Resultado.Botao_Selecionado <> "Sim" Then Exit Sub

        Try
            Dim Origem = Controlador.Movimento_Origem
            Controlador.Apagar_Linha()
            Controlador.Nova_Linha()
            If Origem IsNot Nothing Then Controlador.Iniciar_Movimentacao_Nota_Complementar(Origem)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Retorno_Foco)
        End Try
    End Sub

End Class
