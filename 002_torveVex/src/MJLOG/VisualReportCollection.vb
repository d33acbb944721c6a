' An ArrayList subtype that adds a Sort overload taking a VisualReportFields value and a direction
' flag.
Option Strict On
Option Explicit On 

Namespace MJLOG
Public Class VisualReportCollection
    Inherits ArrayList

    Public Overloads Sub Sort( _
      sortField As VisualReportFields, _
      isAscending As [Boolean])

    End Sub

	Public Enum VisualReportFields As Integer
		initValue
	End Enum
End Class
End Namespace
