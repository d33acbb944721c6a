Namespace pageControls
    'The container of one row (DataItem) of a templated list, handed on by the list's item and command events
    Public Class TemplatedListItem
        Inherits Control
        Implements INamingContainer
        Public DataItem As Object
    End Class
End Namespace
