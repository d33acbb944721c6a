Option Compare Text
Option Strict On

Namespace pageControls
  ''' <summary>
  '''   The TemplatedListItemEventHandler is the method signature
  '''   used to handle events that are caused by the item and 
  '''   alternating item instances in a <see cref="TemplatedList" />.
  ''' </summary>
  Public Delegate Sub TemplatedListItemEventHandler(ByVal sender As Object, ByVal e As TemplatedListItemEventArgs)
End Namespace
