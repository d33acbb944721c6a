Option Compare Text
Option Strict On

Namespace pageControls
  ''' <summary>
  '''   The TemplatedListCommandEventHandler provides the method
  '''   signature used by the Command event that is raised by the
  '''   <see cref="TemplatedList" /> control.
  ''' </summary>
  Public Delegate Sub TemplatedListCommandEventHandler(ByVal source As Object, ByVal e As TemplatedListCommandEventArgs)
End Namespace
