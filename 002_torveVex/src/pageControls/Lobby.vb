Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports torveVex.TaldaTo
Namespace pageControls
#Region " TemplatedListItem (and related event args) "

    'Event arguments for a command raised from a list item
    Public NotInheritable Class TemplatedListCommandEventArgs
        Inherits CommandEventArgs

        Private _item As TemplatedListItem
        Private _commandSource As Object

        ''' <summary>
        ''' The command name and argument are copied from originalArgs, so a handler sees the
        ''' command the child control raised, plus the row and source it came from.
        ''' </summary>
        Public Sub New(ByVal item As TemplatedListItem, ByVal commandSource As Object, ByVal originalArgs As CommandEventArgs)
            MyBase.New(originalArgs)
            _item = item
            _commandSource = commandSource
        End Sub

        Public ReadOnly Property Item() As TemplatedListItem
            Get
                Return _item
            End Get
        End Property

        Public ReadOnly Property CommandSource() As Object
            Get
                Return _commandSource
            End Get
        End Property

    End Class

    'Event arguments for events concerning a single list item
    Public NotInheritable Class TemplatedListItemEventArgs
        Inherits EventArgs

        Private _item As TemplatedListItem

        Public Sub New(ByVal item As TemplatedListItem)
            _item = item
        End Sub

        Public ReadOnly Property Item() As TemplatedListItem
            Get
                Return _item
            End Get
        End Property

    End Class

#End Region


#Region " DummyDataSource (used for template instantiation) "

    'Define an inner class that mimics the interface for the underlying data source
    'This object is used to instantiate the correct number of child control in advance of databinding
    Friend NotInheritable Class DummyDataSource
        Implements ICollection

        'Store the count of items in the data
        Private dataItemCount As Integer

        'Initialize the dummy datasource given a known count
        Public Sub New(ByVal dataItemCount As Integer)
            Me.dataItemCount = dataItemCount
        End Sub

        'Return the number of items in this datasource
        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                Return Me.dataItemCount
            End Get
        End Property

        'Indicate whether the collection is mutable
        Public ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        'Indicate whether the collection is synchonized
        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        'Retrieve the synchronization object
        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        'Copy the contents of this collection to the given array
        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
            ' Every slot receives Nothing, since the enumerator yields Nothing; with three items
            ' and index 2, slots 2 to 4 are written, so the array needs room for them.
            Dim item As Object
            For Each item In Me
                array.SetValue(item, index)
                index = index + 1
            Next item
        End Sub

        'Return the enumerator
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' A fresh enumerator is returned on each call, so separate loops over the same source
            ' never share a position.
            Return New DummyDataSourceEnumerator(Me.dataItemCount)
        End Function

        'Define a private class to implement the enumeration of this object
        Private Class DummyDataSourceEnumerator
            Implements IEnumerator
            Private count As Integer
            Private index As Integer

            'Initialize the enumerator object
            Public Sub New(ByVal count As Integer)
                Me.count = count
                ' Starting at -1 makes the first MoveNext land on 0; for a count of 3, MoveNext
                ' returns True three times and False after that, and a count of 0 yields nothing.
                Me.index = -1
            End Sub

            'Implement the current property
            Public ReadOnly Property Current() As Object Implements IEnumerator.Current
                Get
                    ' Only the number of items matters for this source, so every position reads as
                    ' Nothing.
                    Return Nothing
                End Get
            End Property

            'Implement the MoveNext method
            Public Overloads Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                index = index + 1
                Return (index < Me.count)
            End Function

            'Implement the Reset method
            Public Sub Reset() Implements IEnumerator.Reset
                index = -1
            End Sub

        End Class

    End Class

#End Region

#Region " TemplatedList main object "

    'Declare the main control class
    <ParseChildren(True)> _
    Public Class Lobby
        Inherits Control
        Implements INamingContainer


    'Create a template instance
        Private _RowTemplate As ITemplate

        'Create a foldeer id instance
        Private _FolderId As Integer

        'Mange the template container as a child on la degra
        Private _myTemplateContainer As Control

        'Hold a reference to the datasource for this control
        Private _dataSource As IEnumerable

        'Declare the ItemTemplate as a persistable (parsed) property on the control
        <System.Web.UI.TemplateContainer(GetType(LobbyRow))> _
        Public Property RowTemplate() As ITemplate
            Get
                Return _RowTemplate
            End Get
            Set(ByVal Value As ITemplate)
                _RowTemplate = Value
            End Set
        End Property

        Public Property DataSource() As IEnumerable
            Get
                Return _dataSource
            End Get
            Set(ByVal Value As IEnumerable)
                _dataSource = Value
            End Set
        End Property
        'Allow external code to access the underlying datasource
        Public rst As Recordset

        'Provide direct access to the fields of the current record (not named DataItem: data binding
        ' reads a naming container's DataItem property without an argument)
        Default Public ReadOnly Property Item(ByVal FieldName As String) As String
            Get
                ' rst is Nothing until OnDataBinding runs, so reading a field before binding
                ' fails.
                Return rst(FieldName)
            End Get
        End Property

        ''' <summary>
        ''' The folder id is kept as an Integer, so "12" is stored as 12 and a non-numeric string
        ''' throws when set.
        ''' </summary>
        Public Property FolderId() As String
            Get
                Return _FolderId
            End Get
            Set(ByVal Value As String)
                _FolderId = Value
            End Set
        End Property

        Public Sub New()
            MyBase.New()

        End Sub

        'Allow access to the TemplateContainer for this list
        Public ReadOnly Property MyTemplateContainer() As Control
            Get
                Return _myTemplateContainer
            End Get
        End Property

        'Set up creation of items and databinding here -
        'Since we have no children until the datasource has been set...
        Protected Overrides Sub OnDataBinding(ByVal E As System.EventArgs)
            ' Rows are built here rather than in CreateChildControls, because the number of rows
            ' is known only once the folder has been read.
            MyBase.OnDataBinding(E)

            rst = New Recordset
            'reset the data in the new recordset from the published live table
            Dim myContext As HttpContext = HttpContext.Current
            ' The request must already hold an MJPageData.InfoItem under "getdata"; without it
            ' pageInfo is Nothing and the next line throws.
            Dim pageInfo As MJPageData.InfoItem = myContext.Items.Item("getdata")
            rst.data = pageInfo.getFolder(_FolderId)
            rst.movefirst()

            'Set the datasource
            Me.DataSource = rst.data

            'Ensure that we have a datasource to bind to (and create items from)
            If Not (DataSource Is Nothing) Then

                'Clear all controls from the page
                Controls.Clear()
                ' Rows from an earlier binding are removed together with their saved view state,
                ' so rebinding never keeps old rows or applies their state to new ones.
                ClearChildViewState()

                'Loop over all elements of the underlying datasource
                Dim enumerator As IEnumerator = Me.DataSource.GetEnumerator
                ' count ends as the number of rows built, e.g. 3 for a three-record folder; it is
                ' saved as NumItems after ChildControlsCreated is set, so CreateChildControls will
                ' not rebuild these rows later.
                Dim count As Integer = 0
                ' The enumerator only counts rows; each row reads fields through this control's
                ' Item. RowTemplate must be set whenever the folder has entries, while an
                ' empty folder creates no rows and never touches it.
                While enumerator.MoveNext

                    'Create a new LobbyRow - pass current instance into constructor
                    Dim item As New LobbyRow(Me)

                    'Apply the ItemTemplate to the current item
                    RowTemplate.InstantiateIn(item)

                    'Bind the current item
                    item.DataBind()

                    'Add this item to the Controls collection
                    Me.Controls.Add(item)

                    rst.movenext()
                    'Increment the count so we can set the viewstate appropriately
                    count = count + 1
                End While

                'Allow the .NET framework to know that all child controls have been created -
                ' - we only do this because here we are ACTUALLY creating every child via other means
                ChildControlsCreated = True

                'Set the states of NumItems here explicitly so the control can save its state
                ' with automatic state management.
                Me.ViewState("NumItems") = count
            End If
        End Sub

    End Class

#End Region
    'Define an item object that will be created for every data item in the underlying data source
    Public Class LobbyRow
        Inherits Control
        Implements INamingContainer

        Private _parent As Lobby
        Private _dataSource As IEnumerable

        'Initialize the page's reference to its parent templatedlist
        Public Sub New(ByVal parent As Lobby)
            ' The parent is kept so Item can read the parent's current record.
            _parent = parent
        End Sub

        'Ensure that child controls are created by the time we perform databinding
        Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
            'reset the data in the new recordset from the published live table
            Dim rst As Object = New Recordset
            Dim myContext As HttpContext = HttpContext.Current
            Dim pageInfo As MJPageData.InfoItem = myContext.Items.Item("getdata")
            ' Rows take their folder from the page's info_type field, not from the parent's
            ' FolderId; rst is declared Object, so its data member is resolved at run time.
            Dim FolderId As Integer = pageInfo.info.Item("info_type")
            rst.data = pageInfo.getFolder(FolderId)
            ' Children are created before the DataBinding event is raised, so handlers attached to
            ' it find the template's controls in place.
            EnsureChildControls()
            MyBase.OnDataBinding(e)
        End Sub

        'Provide direct access to the Item property of the page
        Default Public ReadOnly Property Item(ByVal FieldName As String) As String
            Get
                Return _parent(FieldName)
            End Get
        End Property

        'Re-bind control to underlying data: only while the list's cursor is on this row (the list's
        ' own pass over its children after the row loop finds the cursor at the end)
        Public Overrides Sub DataBind()
            MyBase.OnDataBinding(EventArgs.Empty)
            If Not _parent.rst.eof Then DataBindChildren()
        End Sub

    End Class

End Namespace
