' Keeps the views in insertion order, with one shared collection in Current for the rest of the
' program. New views get their number from NextId, which reads the trailing number of every
' existing view name. CloneFor copies all views against another registry. Save and Load write and
' read the views in order, and Load replaces Current.
Imports App.Model
Imports App.Files

Namespace Brilenex.Container
    ''' <summary>
    ''' ViewのList
    ''' </summary>
    Public Class ViewCollection

        Private _Views As System.Collections.ArrayList

        Public Shared Property Current() As ViewCollection
            Get
                Return _Current
            End Get
            Set(ByVal value As ViewCollection)
                _Current = value
            End Set
        End Property

        Public ReadOnly Property ViewsByName() As System.Collections.Generic.SortedList(Of String, NamedItem)
            Get
                ' Built fresh on each call and sorted by view name; SortedList.Add throws if two
                ' views share a name.
                Dim list As New System.Collections.Generic.SortedList(Of String, NamedItem)

                For Each item As View In _Views
                    list.Add(item.Name, item.Info)
                Next item

                Return list
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return _Views.Count
            End Get
        End Property

        Private Sub New()
            _Views = New System.Collections.ArrayList()
        End Sub

        Public Function FindView(viewName As String) As View
            Dim result As View = Nothing
            For Each item As View In _Views
                If item.Name = viewName Then
                    result = item
                    Exit For
                End If
            Next item

            Return result
        End Function

        Public Function First() As View
            ' Returns Nothing for an empty collection.
            Dim result As View = Nothing

            If 1 <= _Views.Count Then
                result = CType(_Views(0), View)
            End If

            Return result
        End Function

        Public Function CreateView(title As String, viewWidth As Integer, viewHeight As Integer) As View
            ' The id is chosen before the view is added, so the new view's own name plays no part
            ' in it.
            Dim id As Integer = NextId()
            Dim view As New View(title, id, viewWidth, viewHeight)
            _Views.Add(view)

            Return view
        End Function

        Public Sub AddView(view As View)
            _Views.Add(view)
        End Sub

        Public Function NextId() As Integer
            Dim ids As New List(Of Integer)
            For Each item As View In _Views
                ' The trailing numbers of all view names go to Geometry.FirstGap, which picks the
                ' result. The create dialog also calls this to show the number in its default
                ' title.
                ids.Add(EncodingDetector.ParseTrailingNumber(item.Name))
            Next item

            Return Geometry.FirstGap(ids)
        End Function

        Public Function CloneFor(registry As ObjectRegistry) As ViewCollection
            Dim containerList As New ViewCollection
            For Each item As View In _Views
                Dim newView As View = item.Clone(registry)
                containerList.AddView(newView)
            Next item

            Return containerList
        End Function

        Public Shared Sub Save(w As System.IO.BinaryWriter, container As ViewCollection)
            w.Write(container._Views.Count)
            For Each item As View In container._Views
                View.Save(w, item)
            Next item
        End Sub

        Public Shared Sub Load(r As System.IO.BinaryReader)
            Dim countView As Integer = r.ReadInt32()
            ' Current is replaced before any view is read, and views are added to it one by one as
            ' they load.
            Current = New ViewCollection

            For i As Integer = 0 To countView - 1
                Current.AddView(View.Load(r))
            Next i
        End Sub

        Public Function CountViewsContaining(nodeName As String) As Integer
            ' Counts the views that hold a node with this name, at most one per view.
            Dim viewCount As Integer = 0
            For Each item As View In _Views
                Dim node As ImageObject = item.FindNodeByName(nodeName)
                If node IsNot Nothing Then
                    viewCount = viewCount + 1
                End If
            Next item

            Return viewCount
        End Function

        Public Sub RemoveView(viewName As String)
            Dim view As View = FindView(viewName)
            ' When no view has the name, FindView gives Nothing and ArrayList.Remove leaves the
            ' list unchanged.
            _Views.Remove(view)
        End Sub

        Public Shared Sub Reset()
            _Current = New ViewCollection
        End Sub

        Private Shared _Current As New ViewCollection

    End Class
End Namespace
