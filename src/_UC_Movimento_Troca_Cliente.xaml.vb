Partial Public MustInherit Class CustomerSwapControl

End Class
