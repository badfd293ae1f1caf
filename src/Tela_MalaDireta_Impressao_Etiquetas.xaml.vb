Imports System.Windows
Imports JaltaRioControls
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
''' <summary>
''' Dockable label-printing screen. Its controls are declared in the XAML. The mailing list's labels are printed with
''' the mailing-label layout chosen, as the labels report prints them (Classe_Layout_Impressao_Relatorio_Etiqueta_Mala):
''' every addressee of the list, after the blank labels asked for.
''' </summary>
Public Class Tela_MalaDireta_Impressao_Etiquetas
    Inherits JaltaRioTela_Acoplavel

    Private WithEvents _Controlador As New Classe_Layout_Impressao_Relatorio_Etiqueta_Mala
    Private _Espera As S9_Funcoes.Espera_Circular

    Private Sub Tela_MalaDireta_Impressao_Etiquetas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Carregada As Boolean
        If Carregada Then Exit Sub
        Carregada = True
        ' Every addressee, in the order of the list.
        _Controlador.Campo_Ordenacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipo_Relatorio_Impressao_Etiquetas_Ordem.Nenhum)
        _Controlador.Quantidade_Etiquetas = Integer.MaxValue
        DataContext = _Controlador
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        _Espera = New S9_Funcoes.Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera, Tela_Raiz, Tela_Em_Si)
        Try
            If _Controlador.Ordem_Layout_Selecionado = 0 Then Throw New Campo_Obrigatorio_Branco("Layout", "Selecione o layout da etiqueta.")
            _Controlador.Imprimir(_Controlador.Ordem_Layout_Selecionado)
        Catch ex As Exception
            _Controlador_Ocorreu_Erro(ex)
        End Try
    End Sub

    Private Sub _Controlador_Ocorreu_Erro(Ex As Exception) Handles _Controlador.Ocorreu_Erro
        Dim Espera = _Espera
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, Retorno_Foco:=btnImprimir, Callback:=Sub() S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Espera))
    End Sub

    Private Sub _Controlador_Concluiu_Impressao() Handles _Controlador.Concluiu_Impressao
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera)
    End Sub
End Class
