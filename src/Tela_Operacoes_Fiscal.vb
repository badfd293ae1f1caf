' Trims the operations screen by overriding Esconde_Campos_Fiscal without calling the base method,
' so only the changes made here apply. It hides four tabs, the screen-config item and several
' general-tab items, and relabels the import text.
Imports System.Windows
Imports JaltaRio_Funcoes

Public Class Tela_Operacoes_Fiscal
    Inherits Tela_Operacoes

    Protected Overrides Sub Esconde_Campos_Fiscal()
        Me.Aba_Impressao.Visibility = Visibility.Collapsed
        Me.Aba_Fiscal.Visibility = Visibility.Collapsed
        Me.Aba_Avancado.Visibility = Visibility.Collapsed
        Me.Aba_Filiais.Visibility = Visibility.Collapsed
        Me.Configurar_Tela.Visibility = Visibility.Collapsed
        Me._UC_Geral.Item_Agrupar_Produtos_Grade_Saida.Visibility = Visibility.Collapsed
        Me._UC_Geral.Ticket_Efetivada_Entrada.Visibility = Visibility.Collapsed
        Me._UC_Geral.Item_Dados_Importacao.Visibility = Visibility.Collapsed
        Me._UC_Geral.Item_Importa_XML_Entrada.Visibility = Visibility.Collapsed

        ' Turns off the Mostra_Acoplar_Desacoplar flag on the control buttons, as the other
        ' screens here do.
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        ' For both effective-output items, the binding on the Visibilidade_Atual attached property
        ' and the one on Visibility are each removed before Collapsed is set. Neither binding can
        ' then restore the element.
        Me._UC_Geral.Nota_Fiscal_Efetivada_Saida.SetBinding(Visibilidade.Visibilidade_AtualProperty, DirectCast(Nothing, String))
        Visibilidade.SetVisibilidade_Atual(Me._UC_Geral.Nota_Fiscal_Efetivada_Saida, Visibility.Collapsed)
        Me._UC_Geral.Nota_Fiscal_Efetivada_Saida.SetBinding(UIElement.VisibilityProperty, DirectCast(Nothing, String))
        Me._UC_Geral.Nota_Fiscal_Efetivada_Saida.Visibility = Visibility.Collapsed

        Me._UC_Geral.Ticket_Efetivada_Saida.SetBinding(Visibilidade.Visibilidade_AtualProperty, DirectCast(Nothing, String))
        Visibilidade.SetVisibilidade_Atual(Me._UC_Geral.Ticket_Efetivada_Saida, Visibility.Collapsed)
        Me._UC_Geral.Ticket_Efetivada_Saida.SetBinding(UIElement.VisibilityProperty, DirectCast(Nothing, String))
        Me._UC_Geral.Ticket_Efetivada_Saida.Visibility = Visibility.Collapsed

        _UC_Geral.Importar_Fiscal.Text = " Ao importar na tela de Saídas ECF, converter para"

        ' Unlike the items above, the loyalty stacks only get Visibilidade_Atual set; any binding
        ' on their Visibility property is left in place.
        Visibilidade.SetVisibilidade_Atual(Me._UC_Geral.Stack_Fidelidade_Saida, Visibility.Collapsed)
        Visibilidade.SetVisibilidade_Atual(Me._UC_Geral.Stack_Fidelidade_Entrada, Visibility.Collapsed)
    End Sub

End Class
