Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal, System.Windows.Markup.IComponentConnector

End Class
