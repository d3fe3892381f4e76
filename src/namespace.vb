''' <summary>
''' Declares event-handler delegate signatures: one for tree events and, in Database, handlers
''' taking event args or a single business object.
''' </summary>
Public Delegate Sub DataTreeEventHandler(ByVal sender As Object, ByVal e As Sample.Gui.DataTreeEventArgs)
Namespace Database
Public Delegate Sub DealerItemEventHandler(ByVal sender As Object, ByVal e As DealerEventArgs)
Public Delegate Sub DealerEventHandler(ByVal sender As Object, ByVal e As DealerEventArgs)
Public Delegate Sub CarItemEventHandler(ByVal sender As Object, ByVal e As CarEventArgs)
Public Delegate Sub CarEventHandler(ByVal sender As Object, ByVal e As CarEventArgs)
''' <summary>
''' Unlike the others, these pass the affected business object itself instead of an event-args
''' wrapper.
''' </summary>
Public Delegate Sub OneDealerEventHandler(ByVal sender As Object, ByVal biz As Sample.Database.Business.Dealer)
Public Delegate Sub OneCarEventHandler(ByVal sender As Object, ByVal biz As Sample.Database.Business.Car)
End Namespace
