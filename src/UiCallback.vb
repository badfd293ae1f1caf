''' <summary>
''' A piece of screen work queued on the dispatcher (Dispatcher.BeginInvoke) or run at once.
''' </summary>
Public Delegate Sub UiCallback()
