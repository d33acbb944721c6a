Namespace pageControls
    ' A list of the rows of its own Query (run before rendering, unless it has none or is not
    ' Enabled), one ItemTemplate per row in a TemplatedListItem holding the row (Hashtable of itemData).
    <ParseChildren(True)> Public Class ItemList
        Inherits Control
        Implements INamingContainer
        Public Query As String
        Public Enabled As Boolean = True
        Private _ItemTemplate As ITemplate

        <TemplateContainer(GetType(TemplatedListItem))> Public Property ItemTemplate() As ITemplate
            Get
                Return _ItemTemplate
            End Get
            Set(ByVal Value As ITemplate)
                _ItemTemplate = Value
            End Set
        End Property

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If Not Enabled Or Query = "" Then Return
            Dim rs As New TaldaTo.Recordset
            rs.open(Query, False, False)
            For Each row As Object In rs.data
                Dim item As New TemplatedListItem
                item.DataItem = row
                _ItemTemplate.InstantiateIn(item)
                Controls.Add(item)
                item.DataBind()
            Next
        End Sub
    End Class
End Namespace
