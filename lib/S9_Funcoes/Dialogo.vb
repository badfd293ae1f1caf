Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Message panel shown inside a screen: it covers Tela_Raiz (the screen's outer grid), disables Tela_Em_Si
''' (the screen's content) while it is up, shows a title, a message and buttons, and when a button is chosen
''' it closes, gives the focus back (Retorno_Foco), raises Dialogo_Concluido and runs the optional callback.
''' Creating one shows it; the answer arrives later, in Dialogo_Concluido (Botao_Selecionado holds the text
''' of the chosen button). The default button (Botao_Padrao) takes Enter and Escape.
''' The screens name the same arguments in many ways; every name they use is accepted and read below.
''' </summary>
Public Class Dialogo
    Inherits UserControl

    Public Enum Botoes
        Ok
        Sim_Nao
        Botao
    End Enum

    Public Enum Icones
        Nenhum
        Informacao
        Atencao
        Erro
        Pergunta
    End Enum

    ''' <summary>Run after the dialog has closed (after Dialogo_Concluido).</summary>
    Public Delegate Sub CallBack_Opcional()

    ''' <summary>No callback: what a dialog is given when nothing is to run after it.</summary>
    Public Shared ReadOnly Null_CallBack_Opcional As CallBack_Opcional = Nothing

    Public Event Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)

    ''' <summary>Text of the button chosen ("" while the dialog is open or when it was closed without a choice).</summary>
    Public Property Botao_Selecionado As String = ""

    ''' <summary>The element that gets the focus when the dialog closes.</summary>
    Public Property Retorno_Foco As UIElement

    ''' <summary>The element the dialog came from: the one given to return the focus to, else the one that had it when the dialog opened.</summary>
    Public ReadOnly Property BOrigem As UIElement
        Get
            Return If(Retorno_Foco, TryCast(_Foco_Anterior, UIElement))
        End Get
    End Property

    Public Property Parametros_Adicionais As Object

    ''' <summary>Whether the dialogs play the warning sound when they show an error or an alert.</summary>
    Public Shared Property Tocar As Boolean = True

    Public ReadOnly Property Texto As String
    Public ReadOnly Property Titulo_Dialogo As String
    Public ReadOnly Property Textos_Botoes As New List(Of String)
    Public ReadOnly Property Texto_Botao_Padrao As String = ""
    Public ReadOnly Property Tamanho_Dialogo As Tamanhos_Dialogo_Modal
    Public ReadOnly Property Concluido As Boolean

    Public ReadOnly Property Resultado As String
        Get
            Return Botao_Selecionado
        End Get
    End Property

    Private ReadOnly _Tela_Raiz As UIElement
    Private ReadOnly _Tela_Em_Si As UIElement
    Private ReadOnly _Funcao_Retorno As CallBack_Opcional
    Private ReadOnly _Animar As Boolean
    Private ReadOnly _Foco_Anterior As IInputElement
    Private ReadOnly _Conclusao As New TaskCompletionSource(Of Dialogo_Concluido_EventArgs)
    Private _Botao_Inicial As Button

    Public Sub New(Tela_Raiz As System.Windows.UIElement, Optional Tela_Em_Si As System.Windows.UIElement = Nothing,
                   Optional Titulo As String = "", Optional Mensagem As String = "",
                   Optional Botoes As Object = Nothing, Optional Estilos_Botoes As Object = Nothing,
                   Optional Padrao_Escape As Boolean = False, Optional Botao_Padrao As Object = "",
                   Optional Tamanho As Tamanhos_Dialogo_Modal = S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao,
                   Optional Parametros_Adicionais As Object = Nothing, Optional Retorno_Foco As Object = Nothing,
                   Optional Erro As Boolean = False, Optional Nome_Estilo_Borda As String = "",
                   Optional Animar As Boolean = True, Optional Alerta As Boolean = False,
                   Optional CallBack As CallBack_Opcional = Nothing,
                   Optional Alinhamento_Mensagem As System.Windows.TextAlignment = System.Windows.TextAlignment.Center,
                   Optional Objeto_Responsavel As Object = Nothing, Optional Objeto As Object = Nothing,
                   Optional _Retorno_Foco As Object = Nothing, Optional Botao_Direito As Object = Nothing,
                   Optional Botao_Fechar As Object = Nothing, Optional Botao_Focado As Object = Nothing,
                   Optional Botao_Foco As Object = Nothing, Optional Botao_Ok As Object = Nothing,
                   Optional Botao_Relativo As Object = Nothing, Optional Botao_Retorno_Foco As Object = Nothing,
                   Optional Botao_Selecionado_Estilo As Object = Nothing, Optional Button As Object = Nothing,
                   Optional CallBack_Objeto_Foco As Object = Nothing, Optional Componente_Origem As Object = Nothing,
                   Optional Componente_Pai As Object = Nothing, Optional Container As Object = Nothing,
                   Optional Control_Foco As Object = Nothing, Optional Controle As Object = Nothing,
                   Optional Controle_Botao_Inicial_Foco As Object = Nothing,
                   Optional Controle_Foco As Object = Nothing,
                   Optional Controle_Foco_Ao_Concluir As Object = Nothing,
                   Optional Controle_Foco_Retorno As Object = Nothing, Optional Controle_Retorno As Object = Nothing,
                   Optional Controle_Retorno_Foco As Object = Nothing, Optional Ctrl_Foco As Object = Nothing,
                   Optional Defaut_Button_Accept As Object = Nothing, Optional Dlg As Object = Nothing,
                   Optional Elemento_Focar As Object = Nothing, Optional Elemento_Foco As Object = Nothing,
                   Optional Elemento_Foco_Ao_Fechar As Object = Nothing,
                   Optional Elemento_Foco_Apos_Fechar As Object = Nothing,
                   Optional Elemento_Foco_Fechar As Object = Nothing,
                   Optional Elemento_Posicionar_Dialogo As Object = Nothing,
                   Optional Focar_Ao_Fechar As Object = Nothing,
                   Optional Focar_Botao_Que_Nao_Eh_Padrao As Object = Nothing,
                   Optional Focar_Fechar As Object = Nothing, Optional Foco As Object = Nothing,
                   Optional Foco_Acessibilidade As Object = Nothing, Optional Foco_Ao_Abrir As Object = Nothing,
                   Optional Foco_Ao_Fechar As Object = Nothing, Optional Foco_Apos_Fechar As Object = Nothing,
                   Optional Foco_Apos_Fechar_Dialogo As Object = Nothing, Optional Foco_Erro As Object = Nothing,
                   Optional Foco_Final As Object = Nothing, Optional Foco_Objeto As Object = Nothing,
                   Optional Foco_Retorno As Object = Nothing, Optional Focus As Object = Nothing,
                   Optional Focus_Elemento_Fechar As Object = Nothing, Optional IrAoBotao As Object = Nothing,
                   Optional Item_Focar As Object = Nothing, Optional Objeto_Ajuda As Object = Nothing,
                   Optional Objeto_Ativador As Object = Nothing, Optional Objeto_Foco As Object = Nothing,
                   Optional Objeto_Foco_Retorno As Object = Nothing, Optional Objeto_Origem As Object = Nothing,
                   Optional Origem_Botao As Object = Nothing, Optional Referencia As Object = Nothing,
                   Optional Sender As Object = Nothing, Optional Tela_Retorno_Foco As Object = Nothing,
                   Optional UIElement As Object = Nothing, Optional Value_Focus As Object = Nothing,
                   Optional Botao_Destaque As Object = Nothing, Optional Frame_Com_Foco As Object = Nothing,
                   Optional Cabecalho As String = Nothing, Optional Texto_Principal As String = Nothing,
                   Optional Msg As String = Nothing, Optional Opcao_1 As Object = Nothing,
                   Optional _Botoes_Texto As Object = Nothing, Optional Dialogo_Botoes As Object = Nothing,
                   Optional Textos_Botoes As Object = Nothing, Optional Botao1_Text As Object = Nothing,
                   Optional Exibir_Botoes_Modal_Opcoes As Object = Nothing,
                   Optional _Botoes_Estilo As Object = Nothing, Optional Botoes_Estilos As Object = Nothing,
                   Optional Estilo_Botoes As Object = Nothing, Optional Estilo_Botao As Object = Nothing,
                   Optional Controles_Para_Ocultar_Nome As Object = Nothing,
                   Optional Icones_Botoes As Object = Nothing, Optional _Padrao_Escape As Object = Nothing,
                   Optional Botao_Cancelar As Object = Nothing, Optional _Default_Ok As Object = Nothing,
                   Optional Botao_Default As Object = Nothing, Optional Tecla_Escape As Object = Nothing,
                   Optional Padrao_Enter As Object = Nothing, Optional Dialogo_Padrao_Em_Foco As Object = Nothing,
                   Optional Inicio_Foco As Object = Nothing, Optional Enter_Padrao As Object = Nothing,
                   Optional Botao_Selecionado As Object = Nothing, Optional _Tamanho As Object = Nothing,
                   Optional bTamanho As Object = Nothing, Optional Modal As Object = Nothing,
                   Optional Estilo As Object = Nothing, Optional Tamanho_Dialogo As Object = Nothing,
                   Optional Tamanho_Modal As Object = Nothing, Optional TamanhoDialogo As Object = Nothing,
                   Optional Tamanhos_Dialogo_Modal As Object = Nothing, Optional Tipo As Object = Nothing,
                   Optional Tipo_Dialogo As Object = Nothing, Optional Tipo_Tamanho_Dialogo As Object = Nothing,
                   Optional _UC As Object = Nothing, Optional Parametro As Object = Nothing,
                   Optional _CallBack_Opcional As CallBack_Opcional = Nothing,
                   Optional CallBack_Opcional As CallBack_Opcional = Nothing,
                   Optional _CallBack As CallBack_Opcional = Nothing, Optional Acao As CallBack_Opcional = Nothing,
                   Optional CallBack_Botao As CallBack_Opcional = Nothing,
                   Optional CallBack_Depois As CallBack_Opcional = Nothing,
                   Optional CallBack_Fechar As CallBack_Opcional = Nothing,
                   Optional CallBack_OK As CallBack_Opcional = Nothing,
                   Optional CallBack_Opcional_Retorno As CallBack_Opcional = Nothing,
                   Optional Completion_Method As CallBack_Opcional = Nothing,
                   Optional Depois_Fechar As CallBack_Opcional = Nothing,
                   Optional Evento_CallBack As CallBack_Opcional = Nothing,
                   Optional OnComplet_Opc As CallBack_Opcional = Nothing,
                   Optional Funcoes_Botoes As CallBack_Opcional = Nothing,
                   Optional _Nome_Estilo_Borda As String = Nothing,
                   Optional Raiz_Dialogo_Interno As String = Nothing,
                   Optional _Alinhamento_Mensagem As Object = Nothing, Optional Alinhamento_Msg As Object = Nothing,
                   Optional Alinhamento_Texto As Object = Nothing, Optional Centraliza_Texto As Object = Nothing,
                   Optional TextAlignment As Object = Nothing, Optional Dialogo_Erro As Object = Nothing,
                   Optional Ponto_Exclamacao As Object = Nothing, Optional Cor_Fundo As Object = Nothing,
                   Optional B_Fechar_Titulo As Object = Nothing, Optional Icone As Object = Nothing,
                   Optional ModoTelaDocumentos As Object = Nothing, Optional EntradaEhSaida As Object = Nothing,
                   Optional enEscurecer_Tela As Object = Nothing, Optional enUsarLimitador As Object = Nothing,
                   Optional Prender_Busca As Object = Nothing, Optional Ativar_Texto_Carregando As Object = Nothing,
                   Optional Exibir_Botao_Sim As Object = Nothing, Optional _Forcar_Modo_Execucao As Object = Nothing,
                   Optional _Retorno_Foco_Pre_Definido_Valido As Object = Nothing,
                   Optional Follow_Focus As Object = Nothing, Optional Fechado_Pelo_Usuario As Object = Nothing,
                   Optional Tela_Conteudo As Object = Nothing)

        _Tela_Raiz = Tela_Raiz
        _Tela_Em_Si = If(Tela_Em_Si, TryCast(Tela_Conteudo, System.Windows.UIElement))
        _Titulo_Dialogo = Primeiro_Texto(Titulo, Cabecalho)
        _Texto = Primeiro_Texto(Mensagem, Texto_Principal, Msg)
        _Textos_Botoes = Textos_Dos_Botoes(Botoes, Opcao_1, _Botoes_Texto, Dialogo_Botoes, Textos_Botoes, Botao1_Text, Exibir_Botoes_Modal_Opcoes)
        _Texto_Botao_Padrao = Primeiro_Texto_Botao(Botao_Padrao, _Default_Ok, Botao_Default, Tecla_Escape, Padrao_Enter, Dialogo_Padrao_Em_Foco, Inicio_Foco, Enter_Padrao, Botao_Selecionado, _Padrao_Escape, Botao_Cancelar)
        _Tamanho_Dialogo = Primeiro_Tamanho(Tamanho, _Tamanho, bTamanho, Modal, Estilo, Tamanho_Dialogo, Tamanho_Modal, TamanhoDialogo, Tamanhos_Dialogo_Modal, Tipo, Tipo_Dialogo, Tipo_Tamanho_Dialogo)
        _Funcao_Retorno = Primeira_CallBack(CallBack, _CallBack_Opcional, CallBack_Opcional, _CallBack, Acao, CallBack_Botao, CallBack_Depois, CallBack_Fechar, CallBack_OK, CallBack_Opcional_Retorno, Completion_Method, Depois_Fechar, Evento_CallBack, OnComplet_Opc, Funcoes_Botoes)
        _Animar = Animar
        Me.Parametros_Adicionais = Primeiro_Objeto(Parametros_Adicionais, _UC, Parametro)
        Me.Retorno_Foco = Primeiro_Elemento(Retorno_Foco, Objeto_Responsavel, Objeto, _Retorno_Foco, Botao_Direito, Botao_Fechar, Botao_Focado, Botao_Foco, Botao_Ok, Botao_Relativo, Botao_Retorno_Foco, Botao_Selecionado_Estilo, Button, CallBack_Objeto_Foco, Componente_Origem, Componente_Pai, Container, Control_Foco, Controle, Controle_Botao_Inicial_Foco, Controle_Foco, Controle_Foco_Ao_Concluir, Controle_Foco_Retorno, Controle_Retorno, Controle_Retorno_Foco, Ctrl_Foco, Defaut_Button_Accept, Dlg, Elemento_Focar, Elemento_Foco, Elemento_Foco_Ao_Fechar, Elemento_Foco_Apos_Fechar, Elemento_Foco_Fechar, Elemento_Posicionar_Dialogo, Focar_Ao_Fechar, Focar_Botao_Que_Nao_Eh_Padrao, Focar_Fechar, Foco, Foco_Acessibilidade, Foco_Ao_Abrir, Foco_Ao_Fechar, Foco_Apos_Fechar, Foco_Apos_Fechar_Dialogo, Foco_Erro, Foco_Final, Foco_Objeto, Foco_Retorno, Focus, Focus_Elemento_Fechar, IrAoBotao, Item_Focar, Objeto_Ajuda, Objeto_Ativador, Objeto_Foco, Objeto_Foco_Retorno, Objeto_Origem, Origem_Botao, Referencia, Sender, Tela_Retorno_Foco, UIElement, Value_Focus, Botao_Destaque, Frame_Com_Foco, Botao_Padrao, _Default_Ok, Botao_Default, Tecla_Escape, Padrao_Enter, Dialogo_Padrao_Em_Foco, Inicio_Foco, Enter_Padrao, Botao_Selecionado, _Padrao_Escape, Botao_Cancelar)
        _Foco_Anterior = Keyboard.FocusedElement

        Dim Com_Erro As Boolean = Erro OrElse Alerta OrElse Verdadeiro(Dialogo_Erro)
        Dim Fundo As Brush = TryCast(Cor_Fundo, Brush)
        Montar(Textos_Dos_Estilos(Estilos_Botoes, _Botoes_Estilo, Botoes_Estilos, Estilo_Botoes, Estilo_Botao, Controles_Para_Ocultar_Nome, Icones_Botoes),
               Primeiro_Alinhamento(Alinhamento_Mensagem, _Alinhamento_Mensagem, Alinhamento_Msg, Alinhamento_Texto, Centraliza_Texto, TextAlignment),
               Primeiro_Texto(Nome_Estilo_Borda, _Nome_Estilo_Borda, Raiz_Dialogo_Interno),
               Fundo, Verdadeiro(B_Fechar_Titulo), Com_Erro,
               If(TypeOf Icone Is [Enum], Icone.ToString(), If(Com_Erro, Icones.Erro.ToString(), "")))

        If Com_Erro AndAlso Tocar Then System.Media.SystemSounds.Beep.Play()
        Exibir()
    End Sub

#Region "Chamadas das telas"

    Public Shared Function Exibir(Tela_Raiz As System.Windows.UIElement, Optional Tela_Em_Si As System.Windows.UIElement = Nothing,
                   Optional Titulo As String = "", Optional Mensagem As String = "",
                   Optional Botoes As Object = Nothing, Optional Estilos_Botoes As Object = Nothing,
                   Optional Padrao_Escape As Boolean = False, Optional Botao_Padrao As Object = "",
                   Optional Tamanho As Tamanhos_Dialogo_Modal = S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao,
                   Optional Parametros_Adicionais As Object = Nothing, Optional Retorno_Foco As Object = Nothing,
                   Optional CallBack As CallBack_Opcional = Nothing, Optional Nome_Estilo_Borda As String = "",
                   Optional Alinhamento_Mensagem As System.Windows.TextAlignment = System.Windows.TextAlignment.Center,
                   Optional Erro As Boolean = False, Optional Animar As Boolean = True,
                   Optional Alerta As Boolean = False, Optional Objeto_Responsavel As Object = Nothing,
                   Optional Objeto As Object = Nothing, Optional _Retorno_Foco As Object = Nothing,
                   Optional Botao_Direito As Object = Nothing, Optional Botao_Fechar As Object = Nothing,
                   Optional Botao_Focado As Object = Nothing, Optional Botao_Foco As Object = Nothing,
                   Optional Botao_Ok As Object = Nothing, Optional Botao_Relativo As Object = Nothing,
                   Optional Botao_Retorno_Foco As Object = Nothing,
                   Optional Botao_Selecionado_Estilo As Object = Nothing, Optional Button As Object = Nothing,
                   Optional CallBack_Objeto_Foco As Object = Nothing, Optional Componente_Origem As Object = Nothing,
                   Optional Componente_Pai As Object = Nothing, Optional Container As Object = Nothing,
                   Optional Control_Foco As Object = Nothing, Optional Controle As Object = Nothing,
                   Optional Controle_Botao_Inicial_Foco As Object = Nothing,
                   Optional Controle_Foco As Object = Nothing,
                   Optional Controle_Foco_Ao_Concluir As Object = Nothing,
                   Optional Controle_Foco_Retorno As Object = Nothing, Optional Controle_Retorno As Object = Nothing,
                   Optional Controle_Retorno_Foco As Object = Nothing, Optional Ctrl_Foco As Object = Nothing,
                   Optional Defaut_Button_Accept As Object = Nothing, Optional Dlg As Object = Nothing,
                   Optional Elemento_Focar As Object = Nothing, Optional Elemento_Foco As Object = Nothing,
                   Optional Elemento_Foco_Ao_Fechar As Object = Nothing,
                   Optional Elemento_Foco_Apos_Fechar As Object = Nothing,
                   Optional Elemento_Foco_Fechar As Object = Nothing,
                   Optional Elemento_Posicionar_Dialogo As Object = Nothing,
                   Optional Focar_Ao_Fechar As Object = Nothing,
                   Optional Focar_Botao_Que_Nao_Eh_Padrao As Object = Nothing,
                   Optional Focar_Fechar As Object = Nothing, Optional Foco As Object = Nothing,
                   Optional Foco_Acessibilidade As Object = Nothing, Optional Foco_Ao_Abrir As Object = Nothing,
                   Optional Foco_Ao_Fechar As Object = Nothing, Optional Foco_Apos_Fechar As Object = Nothing,
                   Optional Foco_Apos_Fechar_Dialogo As Object = Nothing, Optional Foco_Erro As Object = Nothing,
                   Optional Foco_Final As Object = Nothing, Optional Foco_Objeto As Object = Nothing,
                   Optional Foco_Retorno As Object = Nothing, Optional Focus As Object = Nothing,
                   Optional Focus_Elemento_Fechar As Object = Nothing, Optional IrAoBotao As Object = Nothing,
                   Optional Item_Focar As Object = Nothing, Optional Objeto_Ajuda As Object = Nothing,
                   Optional Objeto_Ativador As Object = Nothing, Optional Objeto_Foco As Object = Nothing,
                   Optional Objeto_Foco_Retorno As Object = Nothing, Optional Objeto_Origem As Object = Nothing,
                   Optional Origem_Botao As Object = Nothing, Optional Referencia As Object = Nothing,
                   Optional Sender As Object = Nothing, Optional Tela_Retorno_Foco As Object = Nothing,
                   Optional UIElement As Object = Nothing, Optional Value_Focus As Object = Nothing,
                   Optional Botao_Destaque As Object = Nothing, Optional Frame_Com_Foco As Object = Nothing,
                   Optional Cabecalho As String = Nothing, Optional Texto_Principal As String = Nothing,
                   Optional Msg As String = Nothing, Optional Opcao_1 As Object = Nothing,
                   Optional _Botoes_Texto As Object = Nothing, Optional Dialogo_Botoes As Object = Nothing,
                   Optional Textos_Botoes As Object = Nothing, Optional Botao1_Text As Object = Nothing,
                   Optional Exibir_Botoes_Modal_Opcoes As Object = Nothing,
                   Optional _Botoes_Estilo As Object = Nothing, Optional Botoes_Estilos As Object = Nothing,
                   Optional Estilo_Botoes As Object = Nothing, Optional Estilo_Botao As Object = Nothing,
                   Optional Controles_Para_Ocultar_Nome As Object = Nothing,
                   Optional Icones_Botoes As Object = Nothing, Optional _Padrao_Escape As Object = Nothing,
                   Optional Botao_Cancelar As Object = Nothing, Optional _Default_Ok As Object = Nothing,
                   Optional Botao_Default As Object = Nothing, Optional Tecla_Escape As Object = Nothing,
                   Optional Padrao_Enter As Object = Nothing, Optional Dialogo_Padrao_Em_Foco As Object = Nothing,
                   Optional Inicio_Foco As Object = Nothing, Optional Enter_Padrao As Object = Nothing,
                   Optional Botao_Selecionado As Object = Nothing, Optional _Tamanho As Object = Nothing,
                   Optional bTamanho As Object = Nothing, Optional Modal As Object = Nothing,
                   Optional Estilo As Object = Nothing, Optional Tamanho_Dialogo As Object = Nothing,
                   Optional Tamanho_Modal As Object = Nothing, Optional TamanhoDialogo As Object = Nothing,
                   Optional Tamanhos_Dialogo_Modal As Object = Nothing, Optional Tipo As Object = Nothing,
                   Optional Tipo_Dialogo As Object = Nothing, Optional Tipo_Tamanho_Dialogo As Object = Nothing,
                   Optional _UC As Object = Nothing, Optional Parametro As Object = Nothing,
                   Optional _CallBack_Opcional As CallBack_Opcional = Nothing,
                   Optional CallBack_Opcional As CallBack_Opcional = Nothing,
                   Optional _CallBack As CallBack_Opcional = Nothing, Optional Acao As CallBack_Opcional = Nothing,
                   Optional CallBack_Botao As CallBack_Opcional = Nothing,
                   Optional CallBack_Depois As CallBack_Opcional = Nothing,
                   Optional CallBack_Fechar As CallBack_Opcional = Nothing,
                   Optional CallBack_OK As CallBack_Opcional = Nothing,
                   Optional CallBack_Opcional_Retorno As CallBack_Opcional = Nothing,
                   Optional Completion_Method As CallBack_Opcional = Nothing,
                   Optional Depois_Fechar As CallBack_Opcional = Nothing,
                   Optional Evento_CallBack As CallBack_Opcional = Nothing,
                   Optional OnComplet_Opc As CallBack_Opcional = Nothing,
                   Optional Funcoes_Botoes As CallBack_Opcional = Nothing,
                   Optional _Nome_Estilo_Borda As String = Nothing,
                   Optional Raiz_Dialogo_Interno As String = Nothing,
                   Optional _Alinhamento_Mensagem As Object = Nothing, Optional Alinhamento_Msg As Object = Nothing,
                   Optional Alinhamento_Texto As Object = Nothing, Optional Centraliza_Texto As Object = Nothing,
                   Optional TextAlignment As Object = Nothing, Optional Dialogo_Erro As Object = Nothing,
                   Optional Ponto_Exclamacao As Object = Nothing, Optional Cor_Fundo As Object = Nothing,
                   Optional B_Fechar_Titulo As Object = Nothing, Optional Icone As Object = Nothing,
                   Optional ModoTelaDocumentos As Object = Nothing, Optional EntradaEhSaida As Object = Nothing,
                   Optional enEscurecer_Tela As Object = Nothing, Optional enUsarLimitador As Object = Nothing,
                   Optional Prender_Busca As Object = Nothing, Optional Ativar_Texto_Carregando As Object = Nothing,
                   Optional Exibir_Botao_Sim As Object = Nothing, Optional _Forcar_Modo_Execucao As Object = Nothing,
                   Optional _Retorno_Foco_Pre_Definido_Valido As Object = Nothing,
                   Optional Follow_Focus As Object = Nothing, Optional Fechado_Pelo_Usuario As Object = Nothing,
                   Optional Tela_Conteudo As Object = Nothing) As Dialogo

        Return New Dialogo(Tela_Raiz:=Tela_Raiz, Tela_Em_Si:=Tela_Em_Si, Titulo:=Titulo, Mensagem:=Mensagem,
                     Botoes:=Botoes, Estilos_Botoes:=Estilos_Botoes, Padrao_Escape:=Padrao_Escape,
                     Botao_Padrao:=Botao_Padrao, Tamanho:=Tamanho, Parametros_Adicionais:=Parametros_Adicionais,
                     Retorno_Foco:=Retorno_Foco, Erro:=Erro, Nome_Estilo_Borda:=Nome_Estilo_Borda, Animar:=Animar,
                     Alerta:=Alerta, CallBack:=CallBack, Alinhamento_Mensagem:=Alinhamento_Mensagem,
                     Objeto_Responsavel:=Objeto_Responsavel, Objeto:=Objeto, _Retorno_Foco:=_Retorno_Foco,
                     Botao_Direito:=Botao_Direito, Botao_Fechar:=Botao_Fechar, Botao_Focado:=Botao_Focado,
                     Botao_Foco:=Botao_Foco, Botao_Ok:=Botao_Ok, Botao_Relativo:=Botao_Relativo,
                     Botao_Retorno_Foco:=Botao_Retorno_Foco, Botao_Selecionado_Estilo:=Botao_Selecionado_Estilo,
                     Button:=Button, CallBack_Objeto_Foco:=CallBack_Objeto_Foco,
                     Componente_Origem:=Componente_Origem, Componente_Pai:=Componente_Pai, Container:=Container,
                     Control_Foco:=Control_Foco, Controle:=Controle,
                     Controle_Botao_Inicial_Foco:=Controle_Botao_Inicial_Foco, Controle_Foco:=Controle_Foco,
                     Controle_Foco_Ao_Concluir:=Controle_Foco_Ao_Concluir,
                     Controle_Foco_Retorno:=Controle_Foco_Retorno, Controle_Retorno:=Controle_Retorno,
                     Controle_Retorno_Foco:=Controle_Retorno_Foco, Ctrl_Foco:=Ctrl_Foco,
                     Defaut_Button_Accept:=Defaut_Button_Accept, Dlg:=Dlg, Elemento_Focar:=Elemento_Focar,
                     Elemento_Foco:=Elemento_Foco, Elemento_Foco_Ao_Fechar:=Elemento_Foco_Ao_Fechar,
                     Elemento_Foco_Apos_Fechar:=Elemento_Foco_Apos_Fechar,
                     Elemento_Foco_Fechar:=Elemento_Foco_Fechar,
                     Elemento_Posicionar_Dialogo:=Elemento_Posicionar_Dialogo, Focar_Ao_Fechar:=Focar_Ao_Fechar,
                     Focar_Botao_Que_Nao_Eh_Padrao:=Focar_Botao_Que_Nao_Eh_Padrao, Focar_Fechar:=Focar_Fechar,
                     Foco:=Foco, Foco_Acessibilidade:=Foco_Acessibilidade, Foco_Ao_Abrir:=Foco_Ao_Abrir,
                     Foco_Ao_Fechar:=Foco_Ao_Fechar, Foco_Apos_Fechar:=Foco_Apos_Fechar,
                     Foco_Apos_Fechar_Dialogo:=Foco_Apos_Fechar_Dialogo, Foco_Erro:=Foco_Erro,
                     Foco_Final:=Foco_Final, Foco_Objeto:=Foco_Objeto, Foco_Retorno:=Foco_Retorno, Focus:=Focus,
                     Focus_Elemento_Fechar:=Focus_Elemento_Fechar, IrAoBotao:=IrAoBotao, Item_Focar:=Item_Focar,
                     Objeto_Ajuda:=Objeto_Ajuda, Objeto_Ativador:=Objeto_Ativador, Objeto_Foco:=Objeto_Foco,
                     Objeto_Foco_Retorno:=Objeto_Foco_Retorno, Objeto_Origem:=Objeto_Origem,
                     Origem_Botao:=Origem_Botao, Referencia:=Referencia, Sender:=Sender,
                     Tela_Retorno_Foco:=Tela_Retorno_Foco, UIElement:=UIElement, Value_Focus:=Value_Focus,
                     Botao_Destaque:=Botao_Destaque, Frame_Com_Foco:=Frame_Com_Foco, Cabecalho:=Cabecalho,
                     Texto_Principal:=Texto_Principal, Msg:=Msg, Opcao_1:=Opcao_1, _Botoes_Texto:=_Botoes_Texto,
                     Dialogo_Botoes:=Dialogo_Botoes, Textos_Botoes:=Textos_Botoes, Botao1_Text:=Botao1_Text,
                     Exibir_Botoes_Modal_Opcoes:=Exibir_Botoes_Modal_Opcoes, _Botoes_Estilo:=_Botoes_Estilo,
                     Botoes_Estilos:=Botoes_Estilos, Estilo_Botoes:=Estilo_Botoes, Estilo_Botao:=Estilo_Botao,
                     Controles_Para_Ocultar_Nome:=Controles_Para_Ocultar_Nome, Icones_Botoes:=Icones_Botoes,
                     _Padrao_Escape:=_Padrao_Escape, Botao_Cancelar:=Botao_Cancelar, _Default_Ok:=_Default_Ok,
                     Botao_Default:=Botao_Default, Tecla_Escape:=Tecla_Escape, Padrao_Enter:=Padrao_Enter,
                     Dialogo_Padrao_Em_Foco:=Dialogo_Padrao_Em_Foco, Inicio_Foco:=Inicio_Foco,
                     Enter_Padrao:=Enter_Padrao, Botao_Selecionado:=Botao_Selecionado, _Tamanho:=_Tamanho,
                     bTamanho:=bTamanho, Modal:=Modal, Estilo:=Estilo, Tamanho_Dialogo:=Tamanho_Dialogo,
                     Tamanho_Modal:=Tamanho_Modal, TamanhoDialogo:=TamanhoDialogo,
                     Tamanhos_Dialogo_Modal:=Tamanhos_Dialogo_Modal, Tipo:=Tipo, Tipo_Dialogo:=Tipo_Dialogo,
                     Tipo_Tamanho_Dialogo:=Tipo_Tamanho_Dialogo, _UC:=_UC, Parametro:=Parametro,
                     _CallBack_Opcional:=_CallBack_Opcional, CallBack_Opcional:=CallBack_Opcional,
                     _CallBack:=_CallBack, Acao:=Acao, CallBack_Botao:=CallBack_Botao,
                     CallBack_Depois:=CallBack_Depois, CallBack_Fechar:=CallBack_Fechar, CallBack_OK:=CallBack_OK,
                     CallBack_Opcional_Retorno:=CallBack_Opcional_Retorno, Completion_Method:=Completion_Method,
                     Depois_Fechar:=Depois_Fechar, Evento_CallBack:=Evento_CallBack, OnComplet_Opc:=OnComplet_Opc,
                     Funcoes_Botoes:=Funcoes_Botoes, _Nome_Estilo_Borda:=_Nome_Estilo_Borda,
                     Raiz_Dialogo_Interno:=Raiz_Dialogo_Interno, _Alinhamento_Mensagem:=_Alinhamento_Mensagem,
                     Alinhamento_Msg:=Alinhamento_Msg, Alinhamento_Texto:=Alinhamento_Texto,
                     Centraliza_Texto:=Centraliza_Texto, TextAlignment:=TextAlignment, Dialogo_Erro:=Dialogo_Erro,
                     Ponto_Exclamacao:=Ponto_Exclamacao, Cor_Fundo:=Cor_Fundo, B_Fechar_Titulo:=B_Fechar_Titulo,
                     Icone:=Icone, ModoTelaDocumentos:=ModoTelaDocumentos, EntradaEhSaida:=EntradaEhSaida,
                     enEscurecer_Tela:=enEscurecer_Tela, enUsarLimitador:=enUsarLimitador,
                     Prender_Busca:=Prender_Busca, Ativar_Texto_Carregando:=Ativar_Texto_Carregando,
                     Exibir_Botao_Sim:=Exibir_Botao_Sim, _Forcar_Modo_Execucao:=_Forcar_Modo_Execucao,
                     _Retorno_Foco_Pre_Definido_Valido:=_Retorno_Foco_Pre_Definido_Valido,
                     Follow_Focus:=Follow_Focus, Fechado_Pelo_Usuario:=Fechado_Pelo_Usuario,
                     Tela_Conteudo:=Tela_Conteudo)
    End Function

    ''' <summary>Shows the dialog and completes when it is closed.</summary>
    Public Shared Function ExibirAsync(Tela_Raiz As System.Windows.UIElement, Optional Tela_Em_Si As System.Windows.UIElement = Nothing,
                   Optional Titulo As String = "", Optional Mensagem As String = "",
                   Optional Botoes As Object = Nothing, Optional Estilos_Botoes As Object = Nothing,
                   Optional Padrao_Escape As Boolean = False, Optional Botao_Padrao As Object = "",
                   Optional Tamanho As Tamanhos_Dialogo_Modal = S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao,
                   Optional Parametros_Adicionais As Object = Nothing, Optional Retorno_Foco As Object = Nothing,
                   Optional Nome_Estilo_Borda As String = "",
                   Optional Alinhamento_Mensagem As System.Windows.TextAlignment = System.Windows.TextAlignment.Center,
                   Optional Erro As Boolean = False, Optional Animar As Boolean = True,
                   Optional Alerta As Boolean = False, Optional Objeto_Responsavel As Object = Nothing,
                   Optional Objeto As Object = Nothing, Optional _Retorno_Foco As Object = Nothing,
                   Optional Botao_Direito As Object = Nothing, Optional Botao_Fechar As Object = Nothing,
                   Optional Botao_Focado As Object = Nothing, Optional Botao_Foco As Object = Nothing,
                   Optional Botao_Ok As Object = Nothing, Optional Botao_Relativo As Object = Nothing,
                   Optional Botao_Retorno_Foco As Object = Nothing,
                   Optional Botao_Selecionado_Estilo As Object = Nothing, Optional Button As Object = Nothing,
                   Optional CallBack_Objeto_Foco As Object = Nothing, Optional Componente_Origem As Object = Nothing,
                   Optional Componente_Pai As Object = Nothing, Optional Container As Object = Nothing,
                   Optional Control_Foco As Object = Nothing, Optional Controle As Object = Nothing,
                   Optional Controle_Botao_Inicial_Foco As Object = Nothing,
                   Optional Controle_Foco As Object = Nothing,
                   Optional Controle_Foco_Ao_Concluir As Object = Nothing,
                   Optional Controle_Foco_Retorno As Object = Nothing, Optional Controle_Retorno As Object = Nothing,
                   Optional Controle_Retorno_Foco As Object = Nothing, Optional Ctrl_Foco As Object = Nothing,
                   Optional Defaut_Button_Accept As Object = Nothing, Optional Dlg As Object = Nothing,
                   Optional Elemento_Focar As Object = Nothing, Optional Elemento_Foco As Object = Nothing,
                   Optional Elemento_Foco_Ao_Fechar As Object = Nothing,
                   Optional Elemento_Foco_Apos_Fechar As Object = Nothing,
                   Optional Elemento_Foco_Fechar As Object = Nothing,
                   Optional Elemento_Posicionar_Dialogo As Object = Nothing,
                   Optional Focar_Ao_Fechar As Object = Nothing,
                   Optional Focar_Botao_Que_Nao_Eh_Padrao As Object = Nothing,
                   Optional Focar_Fechar As Object = Nothing, Optional Foco As Object = Nothing,
                   Optional Foco_Acessibilidade As Object = Nothing, Optional Foco_Ao_Abrir As Object = Nothing,
                   Optional Foco_Ao_Fechar As Object = Nothing, Optional Foco_Apos_Fechar As Object = Nothing,
                   Optional Foco_Apos_Fechar_Dialogo As Object = Nothing, Optional Foco_Erro As Object = Nothing,
                   Optional Foco_Final As Object = Nothing, Optional Foco_Objeto As Object = Nothing,
                   Optional Foco_Retorno As Object = Nothing, Optional Focus As Object = Nothing,
                   Optional Focus_Elemento_Fechar As Object = Nothing, Optional IrAoBotao As Object = Nothing,
                   Optional Item_Focar As Object = Nothing, Optional Objeto_Ajuda As Object = Nothing,
                   Optional Objeto_Ativador As Object = Nothing, Optional Objeto_Foco As Object = Nothing,
                   Optional Objeto_Foco_Retorno As Object = Nothing, Optional Objeto_Origem As Object = Nothing,
                   Optional Origem_Botao As Object = Nothing, Optional Referencia As Object = Nothing,
                   Optional Sender As Object = Nothing, Optional Tela_Retorno_Foco As Object = Nothing,
                   Optional UIElement As Object = Nothing, Optional Value_Focus As Object = Nothing,
                   Optional Botao_Destaque As Object = Nothing, Optional Frame_Com_Foco As Object = Nothing,
                   Optional Cabecalho As String = Nothing, Optional Texto_Principal As String = Nothing,
                   Optional Msg As String = Nothing, Optional Opcao_1 As Object = Nothing,
                   Optional _Botoes_Texto As Object = Nothing, Optional Dialogo_Botoes As Object = Nothing,
                   Optional Textos_Botoes As Object = Nothing, Optional Botao1_Text As Object = Nothing,
                   Optional Exibir_Botoes_Modal_Opcoes As Object = Nothing,
                   Optional _Botoes_Estilo As Object = Nothing, Optional Botoes_Estilos As Object = Nothing,
                   Optional Estilo_Botoes As Object = Nothing, Optional Estilo_Botao As Object = Nothing,
                   Optional Controles_Para_Ocultar_Nome As Object = Nothing,
                   Optional Icones_Botoes As Object = Nothing, Optional _Padrao_Escape As Object = Nothing,
                   Optional Botao_Cancelar As Object = Nothing, Optional _Default_Ok As Object = Nothing,
                   Optional Botao_Default As Object = Nothing, Optional Tecla_Escape As Object = Nothing,
                   Optional Padrao_Enter As Object = Nothing, Optional Dialogo_Padrao_Em_Foco As Object = Nothing,
                   Optional Inicio_Foco As Object = Nothing, Optional Enter_Padrao As Object = Nothing,
                   Optional Botao_Selecionado As Object = Nothing, Optional _Tamanho As Object = Nothing,
                   Optional bTamanho As Object = Nothing, Optional Modal As Object = Nothing,
                   Optional Estilo As Object = Nothing, Optional Tamanho_Dialogo As Object = Nothing,
                   Optional Tamanho_Modal As Object = Nothing, Optional TamanhoDialogo As Object = Nothing,
                   Optional Tamanhos_Dialogo_Modal As Object = Nothing, Optional Tipo As Object = Nothing,
                   Optional Tipo_Dialogo As Object = Nothing, Optional Tipo_Tamanho_Dialogo As Object = Nothing,
                   Optional _UC As Object = Nothing, Optional Parametro As Object = Nothing,
                   Optional _CallBack_Opcional As CallBack_Opcional = Nothing,
                   Optional CallBack_Opcional As CallBack_Opcional = Nothing,
                   Optional _CallBack As CallBack_Opcional = Nothing, Optional Acao As CallBack_Opcional = Nothing,
                   Optional CallBack_Botao As CallBack_Opcional = Nothing,
                   Optional CallBack_Depois As CallBack_Opcional = Nothing,
                   Optional CallBack_Fechar As CallBack_Opcional = Nothing,
                   Optional CallBack_OK As CallBack_Opcional = Nothing,
                   Optional CallBack_Opcional_Retorno As CallBack_Opcional = Nothing,
                   Optional Completion_Method As CallBack_Opcional = Nothing,
                   Optional Depois_Fechar As CallBack_Opcional = Nothing,
                   Optional Evento_CallBack As CallBack_Opcional = Nothing,
                   Optional OnComplet_Opc As CallBack_Opcional = Nothing,
                   Optional Funcoes_Botoes As CallBack_Opcional = Nothing,
                   Optional _Nome_Estilo_Borda As String = Nothing,
                   Optional Raiz_Dialogo_Interno As String = Nothing,
                   Optional _Alinhamento_Mensagem As Object = Nothing, Optional Alinhamento_Msg As Object = Nothing,
                   Optional Alinhamento_Texto As Object = Nothing, Optional Centraliza_Texto As Object = Nothing,
                   Optional TextAlignment As Object = Nothing, Optional Dialogo_Erro As Object = Nothing,
                   Optional Ponto_Exclamacao As Object = Nothing, Optional Cor_Fundo As Object = Nothing,
                   Optional B_Fechar_Titulo As Object = Nothing, Optional Icone As Object = Nothing,
                   Optional ModoTelaDocumentos As Object = Nothing, Optional EntradaEhSaida As Object = Nothing,
                   Optional enEscurecer_Tela As Object = Nothing, Optional enUsarLimitador As Object = Nothing,
                   Optional Prender_Busca As Object = Nothing, Optional Ativar_Texto_Carregando As Object = Nothing,
                   Optional Exibir_Botao_Sim As Object = Nothing, Optional _Forcar_Modo_Execucao As Object = Nothing,
                   Optional _Retorno_Foco_Pre_Definido_Valido As Object = Nothing,
                   Optional Follow_Focus As Object = Nothing, Optional Fechado_Pelo_Usuario As Object = Nothing,
                   Optional Tela_Conteudo As Object = Nothing) As Task(Of Dialogo_Concluido_EventArgs)

        Dim D As New Dialogo(Tela_Raiz:=Tela_Raiz, Tela_Em_Si:=Tela_Em_Si, Titulo:=Titulo, Mensagem:=Mensagem,
                     Botoes:=Botoes, Estilos_Botoes:=Estilos_Botoes, Padrao_Escape:=Padrao_Escape,
                     Botao_Padrao:=Botao_Padrao, Tamanho:=Tamanho, Parametros_Adicionais:=Parametros_Adicionais,
                     Retorno_Foco:=Retorno_Foco, Erro:=Erro, Nome_Estilo_Borda:=Nome_Estilo_Borda, Animar:=Animar,
                     Alerta:=Alerta, Alinhamento_Mensagem:=Alinhamento_Mensagem,
                     Objeto_Responsavel:=Objeto_Responsavel, Objeto:=Objeto, _Retorno_Foco:=_Retorno_Foco,
                     Botao_Direito:=Botao_Direito, Botao_Fechar:=Botao_Fechar, Botao_Focado:=Botao_Focado,
                     Botao_Foco:=Botao_Foco, Botao_Ok:=Botao_Ok, Botao_Relativo:=Botao_Relativo,
                     Botao_Retorno_Foco:=Botao_Retorno_Foco, Botao_Selecionado_Estilo:=Botao_Selecionado_Estilo,
                     Button:=Button, CallBack_Objeto_Foco:=CallBack_Objeto_Foco,
                     Componente_Origem:=Componente_Origem, Componente_Pai:=Componente_Pai, Container:=Container,
                     Control_Foco:=Control_Foco, Controle:=Controle,
                     Controle_Botao_Inicial_Foco:=Controle_Botao_Inicial_Foco, Controle_Foco:=Controle_Foco,
                     Controle_Foco_Ao_Concluir:=Controle_Foco_Ao_Concluir,
                     Controle_Foco_Retorno:=Controle_Foco_Retorno, Controle_Retorno:=Controle_Retorno,
                     Controle_Retorno_Foco:=Controle_Retorno_Foco, Ctrl_Foco:=Ctrl_Foco,
                     Defaut_Button_Accept:=Defaut_Button_Accept, Dlg:=Dlg, Elemento_Focar:=Elemento_Focar,
                     Elemento_Foco:=Elemento_Foco, Elemento_Foco_Ao_Fechar:=Elemento_Foco_Ao_Fechar,
                     Elemento_Foco_Apos_Fechar:=Elemento_Foco_Apos_Fechar,
                     Elemento_Foco_Fechar:=Elemento_Foco_Fechar,
                     Elemento_Posicionar_Dialogo:=Elemento_Posicionar_Dialogo, Focar_Ao_Fechar:=Focar_Ao_Fechar,
                     Focar_Botao_Que_Nao_Eh_Padrao:=Focar_Botao_Que_Nao_Eh_Padrao, Focar_Fechar:=Focar_Fechar,
                     Foco:=Foco, Foco_Acessibilidade:=Foco_Acessibilidade, Foco_Ao_Abrir:=Foco_Ao_Abrir,
                     Foco_Ao_Fechar:=Foco_Ao_Fechar, Foco_Apos_Fechar:=Foco_Apos_Fechar,
                     Foco_Apos_Fechar_Dialogo:=Foco_Apos_Fechar_Dialogo, Foco_Erro:=Foco_Erro,
                     Foco_Final:=Foco_Final, Foco_Objeto:=Foco_Objeto, Foco_Retorno:=Foco_Retorno, Focus:=Focus,
                     Focus_Elemento_Fechar:=Focus_Elemento_Fechar, IrAoBotao:=IrAoBotao, Item_Focar:=Item_Focar,
                     Objeto_Ajuda:=Objeto_Ajuda, Objeto_Ativador:=Objeto_Ativador, Objeto_Foco:=Objeto_Foco,
                     Objeto_Foco_Retorno:=Objeto_Foco_Retorno, Objeto_Origem:=Objeto_Origem,
                     Origem_Botao:=Origem_Botao, Referencia:=Referencia, Sender:=Sender,
                     Tela_Retorno_Foco:=Tela_Retorno_Foco, UIElement:=UIElement, Value_Focus:=Value_Focus,
                     Botao_Destaque:=Botao_Destaque, Frame_Com_Foco:=Frame_Com_Foco, Cabecalho:=Cabecalho,
                     Texto_Principal:=Texto_Principal, Msg:=Msg, Opcao_1:=Opcao_1, _Botoes_Texto:=_Botoes_Texto,
                     Dialogo_Botoes:=Dialogo_Botoes, Textos_Botoes:=Textos_Botoes, Botao1_Text:=Botao1_Text,
                     Exibir_Botoes_Modal_Opcoes:=Exibir_Botoes_Modal_Opcoes, _Botoes_Estilo:=_Botoes_Estilo,
                     Botoes_Estilos:=Botoes_Estilos, Estilo_Botoes:=Estilo_Botoes, Estilo_Botao:=Estilo_Botao,
                     Controles_Para_Ocultar_Nome:=Controles_Para_Ocultar_Nome, Icones_Botoes:=Icones_Botoes,
                     _Padrao_Escape:=_Padrao_Escape, Botao_Cancelar:=Botao_Cancelar, _Default_Ok:=_Default_Ok,
                     Botao_Default:=Botao_Default, Tecla_Escape:=Tecla_Escape, Padrao_Enter:=Padrao_Enter,
                     Dialogo_Padrao_Em_Foco:=Dialogo_Padrao_Em_Foco, Inicio_Foco:=Inicio_Foco,
                     Enter_Padrao:=Enter_Padrao, Botao_Selecionado:=Botao_Selecionado, _Tamanho:=_Tamanho,
                     bTamanho:=bTamanho, Modal:=Modal, Estilo:=Estilo, Tamanho_Dialogo:=Tamanho_Dialogo,
                     Tamanho_Modal:=Tamanho_Modal, TamanhoDialogo:=TamanhoDialogo,
                     Tamanhos_Dialogo_Modal:=Tamanhos_Dialogo_Modal, Tipo:=Tipo, Tipo_Dialogo:=Tipo_Dialogo,
                     Tipo_Tamanho_Dialogo:=Tipo_Tamanho_Dialogo, _UC:=_UC, Parametro:=Parametro,
                     _CallBack_Opcional:=_CallBack_Opcional, CallBack_Opcional:=CallBack_Opcional,
                     _CallBack:=_CallBack, Acao:=Acao, CallBack_Botao:=CallBack_Botao,
                     CallBack_Depois:=CallBack_Depois, CallBack_Fechar:=CallBack_Fechar, CallBack_OK:=CallBack_OK,
                     CallBack_Opcional_Retorno:=CallBack_Opcional_Retorno, Completion_Method:=Completion_Method,
                     Depois_Fechar:=Depois_Fechar, Evento_CallBack:=Evento_CallBack, OnComplet_Opc:=OnComplet_Opc,
                     Funcoes_Botoes:=Funcoes_Botoes, _Nome_Estilo_Borda:=_Nome_Estilo_Borda,
                     Raiz_Dialogo_Interno:=Raiz_Dialogo_Interno, _Alinhamento_Mensagem:=_Alinhamento_Mensagem,
                     Alinhamento_Msg:=Alinhamento_Msg, Alinhamento_Texto:=Alinhamento_Texto,
                     Centraliza_Texto:=Centraliza_Texto, TextAlignment:=TextAlignment, Dialogo_Erro:=Dialogo_Erro,
                     Ponto_Exclamacao:=Ponto_Exclamacao, Cor_Fundo:=Cor_Fundo, B_Fechar_Titulo:=B_Fechar_Titulo,
                     Icone:=Icone, ModoTelaDocumentos:=ModoTelaDocumentos, EntradaEhSaida:=EntradaEhSaida,
                     enEscurecer_Tela:=enEscurecer_Tela, enUsarLimitador:=enUsarLimitador,
                     Prender_Busca:=Prender_Busca, Ativar_Texto_Carregando:=Ativar_Texto_Carregando,
                     Exibir_Botao_Sim:=Exibir_Botao_Sim, _Forcar_Modo_Execucao:=_Forcar_Modo_Execucao,
                     _Retorno_Foco_Pre_Definido_Valido:=_Retorno_Foco_Pre_Definido_Valido,
                     Follow_Focus:=Follow_Focus, Fechado_Pelo_Usuario:=Fechado_Pelo_Usuario,
                     Tela_Conteudo:=Tela_Conteudo)
        Return D._Conclusao.Task
    End Function

    ''' <summary>Like ExibirAsync, with the callback in the place Exibir has it.</summary>
    Public Shared Function ShowDialogAsync(Tela_Raiz As UIElement, Tela_Em_Si As UIElement,
                                           Optional Titulo As String = "", Optional Mensagem As String = "",
                                           Optional Botoes As Object = Nothing, Optional Estilos_Botoes As Object = Nothing,
                                           Optional Padrao_Escape As Boolean = False, Optional Botao_Padrao As Object = "",
                                           Optional Tamanho As Tamanhos_Dialogo_Modal = S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao,
                                           Optional Parametros_Adicionais As Object = Nothing, Optional Retorno_Foco As Object = Nothing,
                                           Optional CallBack As CallBack_Opcional = Nothing, Optional Nome_Estilo_Borda As String = "",
                                           Optional Alinhamento_Mensagem As TextAlignment = TextAlignment.Center,
                                           Optional Erro As Boolean = False, Optional Animar As Boolean = True,
                                           Optional Alerta As Boolean = False) As Task(Of Dialogo_Concluido_EventArgs)
        Dim D As New Dialogo(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem, Botoes, Estilos_Botoes, Padrao_Escape, Botao_Padrao,
                             Tamanho, Parametros_Adicionais, Retorno_Foco, Erro, Nome_Estilo_Borda, Animar, Alerta, CallBack,
                             Alinhamento_Mensagem)
        Return D._Conclusao.Task
    End Function

    ''' <summary>Shows a message (Tela_Em_Si first, as its callers pass it) and completes when it is closed.</summary>
    Public Shared Function ShowAsync(Tela_Em_Si As UIElement, Tela_Raiz As UIElement, Titulo As String, Mensagem As String,
                                     Optional Estilo As Botoes = Botoes.Ok,
                                     Optional Item_Focar As Object = Nothing) As Task(Of Dialogo_Concluido_EventArgs)
        Dim D As New Dialogo(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem, Estilo, Retorno_Foco:=Item_Focar)
        Return D._Conclusao.Task
    End Function

    ''' <summary>Asks a yes/no question ("Não" is the default answer) and completes with True when the answer is "Sim".
    ''' The additional text goes under the question.</summary>
    Public Shared Async Function Exibir_Pergunta(Tela_Raiz As UIElement, Tela_Em_Si As UIElement, Titulo As String, Mensagem As String,
                                                 Optional Foco As Object = Nothing,
                                                 Optional II_Texto_Adicional As String = "") As Task(Of Boolean)
        Dim Texto_Completo As String = Mensagem
        If Not String.IsNullOrEmpty(II_Texto_Adicional) Then Texto_Completo &= Environment.NewLine & Environment.NewLine & II_Texto_Adicional
        Dim Pergunta As New Dialogo(Tela_Raiz, Tela_Em_Si, Titulo, Texto_Completo, New String() {"Sim", "Não"},
                                    New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                    Tamanhos_Dialogo_Modal.Medio, Nothing, Foco)
        Dim Resposta As Dialogo_Concluido_EventArgs = Await Pergunta._Conclusao.Task
        Return Resposta.Botao_Clicado = "Sim"
    End Function

    ''' <summary>Shows an exception's message as an error dialog.</summary>
    Public Shared Function Exibir_Erro(Excecao As Exception, Tela_Raiz As UIElement, Tela_Em_Si As UIElement,
                                       Optional Tela_Origem As Object = Nothing,
                                       Optional Retorno_Foco As Object = Nothing) As Dialogo
        Dim Texto_Erro As String = If(Excecao Is Nothing, "", Excecao.Message)
        If Excecao IsNot Nothing Then System.Diagnostics.Trace.TraceError("{0}: {1}", If(Tela_Origem, ""), Excecao)
        Return New Dialogo(Tela_Raiz, Tela_Em_Si, "Erro", Texto_Erro, Tamanho:=Tamanhos_Dialogo_Modal.Medio,
                           Retorno_Foco:=Retorno_Foco, Erro:=True)
    End Function

#End Region

#Region "Exibição"

    ''' <summary>Puts the dialog over Tela_Raiz (again, if it was closed).</summary>
    Public Sub Exibir()
        _Concluido = False
        If Modulo_Animacoes.Localiza_Painel(_Tela_Raiz) Is Nothing AndAlso _Tela_Em_Si Is Nothing Then
            ' No screen to show it in: it goes over the active window.
            Modulo_Animacoes.Exibir_Sobre(Me, Nothing, If(_Animar, 150, 0))
        Else
            Modulo_Animacoes.Exibir_Tela(Me, _Tela_Raiz, _Tela_Em_Si, True, If(_Animar, 150, 0), 0, False, Nothing, Nothing, False, _Botao_Inicial)
        End If
    End Sub

    Private Sub Montar(Estilos As List(Of String), Alinhamento As TextAlignment, Estilo_Borda As String,
                       Fundo As Brush, Botao_Fechar_Titulo As Boolean, Com_Erro As Boolean, Nome_Icone As String)
        Dim Medida As Size = Medidas(_Tamanho_Dialogo)
        Dim Recursos As FrameworkElement = If(TryCast(_Tela_Raiz, FrameworkElement), Me)

        Dim Painel As New Border With {
            .Width = Medida.Width,
            .MinHeight = Medida.Height,
            .HorizontalAlignment = HorizontalAlignment.Center,
            .VerticalAlignment = VerticalAlignment.Center,
            .Background = If(Fundo, Brushes.White),
            .BorderBrush = If(Com_Erro, Brushes.Firebrick, Brushes.Gray),
            .BorderThickness = New Thickness(1),
            .CornerRadius = New CornerRadius(4),
            .Padding = New Thickness(16, 12, 16, 12)}
        Dim Estilo_Painel As Style = Estilo_Para(Recursos, Estilo_Borda, GetType(Border))
        If Estilo_Painel IsNot Nothing Then Painel.Style = Estilo_Painel

        Dim Corpo As New DockPanel With {.LastChildFill = True}

        Dim Cabecalho As New DockPanel With {.Margin = New Thickness(0, 0, 0, 8)}
        DockPanel.SetDock(Cabecalho, Dock.Top)
        If Botao_Fechar_Titulo Then
            Dim Fechar As New Button With {.Content = "X", .Width = 24, .Height = 24, .Focusable = False}
            AddHandler Fechar.Click, Sub() Concluir("", -1)
            DockPanel.SetDock(Fechar, Dock.Right)
            Cabecalho.Children.Add(Fechar)
        End If
        Dim Simbolo As String = Simbolo_Do_Icone(Nome_Icone)
        If Simbolo <> "" Then
            Dim Marca As New TextBlock With {.Text = Simbolo, .FontSize = 16, .FontWeight = FontWeights.Bold, .Margin = New Thickness(0, 0, 8, 0),
                                             .Foreground = If(Nome_Icone = Icones.Erro.ToString(), Brushes.Firebrick, Brushes.SteelBlue)}
            DockPanel.SetDock(Marca, Dock.Left)
            Cabecalho.Children.Add(Marca)
        End If
        Cabecalho.Children.Add(New TextBlock With {.Text = _Titulo_Dialogo, .FontSize = 16, .FontWeight = FontWeights.Bold,
                                                   .TextTrimming = TextTrimming.CharacterEllipsis,
                                                   .Foreground = If(Com_Erro, Brushes.Firebrick, Brushes.Black)})
        Corpo.Children.Add(Cabecalho)

        Dim Painel_Botoes As New StackPanel With {.Orientation = Orientation.Horizontal,
                                                  .HorizontalAlignment = HorizontalAlignment.Right,
                                                  .Margin = New Thickness(0, 12, 0, 0)}
        DockPanel.SetDock(Painel_Botoes, Dock.Bottom)
        Dim Indice_Padrao As Integer = _Textos_Botoes.IndexOf(_Texto_Botao_Padrao)
        For i As Integer = 0 To _Textos_Botoes.Count - 1
            Dim Indice As Integer = i
            Dim Texto_Botao As String = _Textos_Botoes(i)
            Dim B As New Button With {.Content = Texto_Botao, .MinWidth = 80, .Margin = New Thickness(6, 0, 0, 0),
                                      .Padding = New Thickness(10, 4, 10, 4)}
            If i < Estilos.Count Then
                Dim Estilo_Botao As Style = Estilo_Para(Recursos, Estilos(i), GetType(Button))
                If Estilo_Botao IsNot Nothing Then B.Style = Estilo_Botao
            End If
            ' The default button answers Enter and Escape; without one, Enter is the first button and Escape the last.
            B.IsDefault = If(Indice_Padrao >= 0, i = Indice_Padrao, i = 0)
            B.IsCancel = If(Indice_Padrao >= 0, i = Indice_Padrao, i = _Textos_Botoes.Count - 1)
            AddHandler B.Click, Sub() Concluir(Texto_Botao, Indice)
            If B.IsDefault Then _Botao_Inicial = B
            Painel_Botoes.Children.Add(B)
        Next
        Corpo.Children.Add(Painel_Botoes)

        Dim Rolagem As New ScrollViewer With {.VerticalScrollBarVisibility = ScrollBarVisibility.Auto,
                                              .HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled,
                                              .Focusable = False}
        Rolagem.Content = New TextBlock With {.Text = _Texto, .TextWrapping = TextWrapping.Wrap, .TextAlignment = Alinhamento,
                                              .VerticalAlignment = VerticalAlignment.Center}
        Corpo.Children.Add(Rolagem)

        Painel.Child = Corpo
        Dim Cobertura As New Grid With {.Background = New SolidColorBrush(Color.FromArgb(&H66, 0, 0, 0))}
        Cobertura.Children.Add(Painel)
        Me.Content = Cobertura
        Dim Raiz As FrameworkElement = TryCast(_Tela_Raiz, FrameworkElement)
        If Raiz IsNot Nothing AndAlso Raiz.ActualHeight > 0 Then Painel.MaxHeight = Raiz.ActualHeight * 0.9
    End Sub

    ''' <summary>Closes the dialog with the given button (index -1: closed without a choice).</summary>
    Public Sub Concluir(Texto_Botao As String, Indice As Integer)
        If _Concluido Then Exit Sub
        _Concluido = True
        Botao_Selecionado = Texto_Botao
        Dim Args As New Dialogo_Concluido_EventArgs(Texto_Botao, Indice, Parametros_Adicionais)
        Modulo_Animacoes.Ocultar_Tela(Me, If(_Animar, 150, 0), 0, True,
                                      New Animacoes.Opacidade_CallBack(Sub() Finalizar(Args)), False, Nothing)
    End Sub

    Private Sub Finalizar(Args As Dialogo_Concluido_EventArgs)
        If Retorno_Foco IsNot Nothing Then
            Retorno_Foco.Focus()
        ElseIf TypeOf _Foco_Anterior Is UIElement Then
            DirectCast(_Foco_Anterior, UIElement).Focus()
        End If
        RaiseEvent Dialogo_Concluido(Me, Args)
        If _Funcao_Retorno IsNot Nothing Then _Funcao_Retorno()
        _Conclusao.TrySetResult(Args)
    End Sub

    ''' <summary>The mark shown before the title for an icon name (Informacao, Atencao, Erro, Pergunta).</summary>
    Private Shared Function Simbolo_Do_Icone(Nome As String) As String
        Select Case Nome
            Case Icones.Informacao.ToString() : Return "i"
            Case Icones.Atencao.ToString() : Return "!"
            Case Icones.Erro.ToString() : Return "X"
            Case Icones.Pergunta.ToString() : Return "?"
        End Select
        Return ""
    End Function

    Private Shared Function Estilo_Para(Recursos As FrameworkElement, Chave As String, Tipo As Type) As Style
        If String.IsNullOrEmpty(Chave) Then Return Nothing
        Dim Estilo As Style = TryCast(Recursos.TryFindResource(Chave), Style)
        If Estilo Is Nothing OrElse (Estilo.TargetType IsNot Nothing AndAlso Not Estilo.TargetType.IsAssignableFrom(Tipo)) Then Return Nothing
        Return Estilo
    End Function

#End Region

#Region "Leitura dos argumentos"

    ''' <summary>Width and least height of the panel for a size name: small, medium or large names, or the
    ''' figures the name holds (Pequeno_300x255, Tamanho_350, Dialogo_600x300).</summary>
    Public Shared Function Medidas(Tamanho As Tamanhos_Dialogo_Modal) As Size
        Dim Nome As String = [Enum].GetName(GetType(Tamanhos_Dialogo_Modal), Tamanho)
        If Nome Is Nothing Then Nome = ""
        Dim Figuras As Match = Regex.Match(Nome, "(\d{3})x(\d{2,3})")
        If Figuras.Success Then Return New Size(CDbl(Figuras.Groups(1).Value), CDbl(Figuras.Groups(2).Value))
        Dim Largura As Match = Regex.Match(Nome, "_(\d{3})$")
        If Largura.Success Then Return New Size(CDbl(Largura.Groups(1).Value), 180)
        Dim N As String = Nome.ToLowerInvariant()
        If N.StartsWith("pequen") OrElse N.StartsWith("peq") OrElse N.Contains("_peq") OrElse N.Contains("pequen") OrElse
           N.Contains("minimo") OrElse N.Contains("menor") OrElse N.StartsWith("mini") OrElse N = "micro" OrElse N = "small" OrElse
           N = "p" OrElse N = "pp" OrElse N = "alerta" OrElse N = "aviso" OrElse N = "um_quarto" OrElse N = "tamanho_75" OrElse
           N = "quadrado_75" OrElse N = "cem" Then
            Return New Size(360, 170)
        End If
        If N.StartsWith("grande") OrElse N = "g" OrElse N = "maior" OrElse N.StartsWith("maximo") OrElse N.StartsWith("max") OrElse
           N.Contains("grande") OrElse N = "meia_tela" OrElse N = "dois_terco_tela" OrElse N = "corpo_texto" OrElse N = "alto" Then
            Return New Size(620, 320)
        End If
        Return New Size(460, 220)
    End Function

    Private Shared Function Primeiro_Texto(ParamArray Valores() As String) As String
        For Each V As String In Valores
            If Not String.IsNullOrEmpty(V) Then Return V
        Next
        Return ""
    End Function

    Private Shared Function Primeiro_Objeto(ParamArray Valores() As Object) As Object
        For Each V As Object In Valores
            If V IsNot Nothing Then Return V
        Next
        Return Nothing
    End Function

    Private Shared Function Primeiro_Elemento(ParamArray Valores() As Object) As UIElement
        For Each V As Object In Valores
            If TypeOf V Is UIElement Then Return DirectCast(V, UIElement)
        Next
        Return Nothing
    End Function

    Private Shared Function Primeira_CallBack(ParamArray Valores() As CallBack_Opcional) As CallBack_Opcional
        For Each V As CallBack_Opcional In Valores
            If V IsNot Nothing Then Return V
        Next
        Return Nothing
    End Function

    Private Shared Function Primeiro_Texto_Botao(ParamArray Valores() As Object) As String
        For Each V As Object In Valores
            If TypeOf V Is String AndAlso CStr(V) <> "" Then Return CStr(V)
        Next
        Return ""
    End Function

    Private Shared Function Primeiro_Tamanho(Padrao As Tamanhos_Dialogo_Modal, ParamArray Valores() As Object) As Tamanhos_Dialogo_Modal
        For Each V As Object In Valores
            If TypeOf V Is Tamanhos_Dialogo_Modal OrElse TypeOf V Is Integer Then Return CType(V, Tamanhos_Dialogo_Modal)
        Next
        Return Padrao
    End Function

    Private Shared Function Primeiro_Alinhamento(Padrao As TextAlignment, ParamArray Valores() As Object) As TextAlignment
        For Each V As Object In Valores
            If TypeOf V Is TextAlignment Then Return DirectCast(V, TextAlignment)
        Next
        Return Padrao
    End Function

    Private Shared Function Verdadeiro(ParamArray Valores() As Object) As Boolean
        For Each V As Object In Valores
            If TypeOf V Is Boolean AndAlso CBool(V) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Button texts: a list of texts, one text, Botoes.Sim_Nao, or a True "yes/no" flag; "OK" when none is given.</summary>
    Public Shared Function Textos_Dos_Botoes(ParamArray Valores() As Object) As List(Of String)
        For Each V As Object In Valores
            If TypeOf V Is String Then
                If CStr(V) <> "" Then Return New List(Of String) From {CStr(V)}
            ElseIf TypeOf V Is IEnumerable(Of String) Then
                Dim Lista As List(Of String) = DirectCast(V, IEnumerable(Of String)).Where(Function(T) Not String.IsNullOrEmpty(T)).ToList()
                If Lista.Count > 0 Then Return Lista
            ElseIf TypeOf V Is Botoes Then
                If DirectCast(V, Botoes) = Botoes.Sim_Nao Then Return New List(Of String) From {"Sim", "Não"}
                Return New List(Of String) From {"OK"}
            ElseIf TypeOf V Is Boolean AndAlso CBool(V) Then
                Return New List(Of String) From {"Sim", "Não"}
            End If
        Next
        Return New List(Of String) From {"OK"}
    End Function

    Private Shared Function Textos_Dos_Estilos(ParamArray Valores() As Object) As List(Of String)
        For Each V As Object In Valores
            If TypeOf V Is String AndAlso CStr(V) <> "" Then Return New List(Of String) From {CStr(V)}
            If TypeOf V Is IEnumerable(Of String) Then Return DirectCast(V, IEnumerable(Of String)).ToList()
        Next
        Return New List(Of String)
    End Function

#End Region

End Class
