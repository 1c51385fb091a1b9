' Reads a file of comma-separated name pairs, checks them against the object registry and the
' current view, then places the missing nodes inside a chosen rectangle and links every pair as
' one undoable step. LoadFile must run first: it fills _pairs, NamesToPlace and UnregisteredNames,
' which ApplyLayout reads. Bounds is set from outside while IsSelecting is on. HasBounds reports
' whether Bounds has any area. SetBatch supplies the batch that ApplyLayout records first in the
' history. All state is Shared, so each load replaces the one before.
Imports System.IO
Imports App.Model
Imports App.Files
Imports Brilenex.Container
Namespace App.Commands
Public Class DiagramLoader
	''' <summary>
	''' Holds one file line split on its comma; the parts are kept exactly as written, with no
	''' trimming, so "a, b" gives a second name of " b".
	''' </summary>
	Private Class LinePair
		Private _first As String
		Public ReadOnly Property First() As String
			Get
				Return Me._first
			End Get
		End Property
		Private _second As String
		Public ReadOnly Property Second() As String
			Get
				Return Me._second
			End Get
		End Property

		Public Sub New(ByVal line As String)
			Dim parts As String() = line.Split(","c)
			' A line with no comma or with more than one, including an empty line, gives a part
			' count other than two and throws. That aborts LoadFile with _pairs holding only the
			' lines read so far.
			If parts.Length <> 2 Then
				Throw New Exception("ファイル形式が不正です。")
			End If
			Me._first = parts(0)
			Me._second = parts(1)
		End Sub
	End Class

	''' <summary>
	''' Setting the property calls SetZoomEnabled with the opposite value.
	''' </summary>
	Public Shared Property IsSelecting() As Boolean
		Get
			Return DiagramLoader._isSelecting
		End Get
		Set(ByVal value As Boolean)
			DiagramLoader._isSelecting = value
			If DiagramLoader._isSelecting Then
				MainForm.Instance.SetZoomEnabled(False)
			Else
				MainForm.Instance.SetZoomEnabled(True)
			End If
		End Set
	End Property
	''' <summary>
	''' False while either side of Bounds is zero; a Rectangle field that was never assigned has
	''' zero size, so HasBounds starts False.
	''' </summary>
	Public Shared ReadOnly Property HasBounds() As Boolean
		Get
			Dim result As Boolean = True
			If DiagramLoader.Bounds.Width = 0 OrElse DiagramLoader.Bounds.Height = 0 Then
				result = False
			End If

			Return result
		End Get
	End Property
	''' <summary>
	''' Set by SelectionTool2 when a valid band ends while IsSelecting is on; ApplyLayout lays nodes
	''' out inside it.
	''' </summary>
	Public Shared Bounds As Rectangle
	''' <summary>
	''' After LoadFile, holds the distinct names from the file that the registry does not know.
	''' </summary>
	Public Shared UnregisteredNames As List(Of String)
	''' <summary>
	''' Names the current view lacks, in the order they came out of the name set; ApplyLayout places
	''' them in this order.
	''' </summary>
	Public Shared NamesToPlace As List(Of String)
	Private Shared _pairs As List(Of LinePair)
	''' <summary>
	''' Set by SetBatch; ApplyLayout pushes it into the history ahead of the placement and link
	''' batches.
	''' </summary>
	Private Shared _batch As CommandBatch

	Private Sub New()
	End Sub

	''' <summary>
	''' Names are counted once each, because of the HashSet. unknownCount counts names absent from
	''' the registry. missingCount adds registered names that ContainsItem rejects. isConsistent turns False
	''' on any missing name or on any pair that FindLinkByTitle cannot find.
	''' </summary>
	Public Shared Sub LoadFile(ByVal fileName As String, ByRef hasUnknown As Boolean, ByRef isConsistent As Boolean, ByRef unknownCount As Integer, ByRef missingCount As Integer)
		'Default
		hasUnknown = False
		isConsistent = True

		unknownCount = 0
		missingCount = 0

		' A new list for each load, so pairs from an earlier file are dropped.
		DiagramLoader._pairs = New List(Of LinePair)

		Dim names As New HashSet(Of String)
		Dim fileEncoding As System.Text.Encoding
		Dim line As String
		Dim pair As LinePair
		Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
			' The encoding is detected on the open stream, and the reader is then built on that
			' same stream.
			fileEncoding = EncodingDetector.DetectEncoding(stream)
			Using reader As New StreamReader(stream, fileEncoding)
				line = ""
				Do
					line = reader.ReadLine()
					If line Is Nothing Then Exit Do
					pair = New LinePair(line)

					DiagramLoader._pairs.Add(pair)

					' Both names go into the set, so a name that appears on several lines, or on
					' both sides of a line, is checked once.
					names.Add(pair.First)
					names.Add(pair.Second)
				Loop
				reader.Close()
			End Using
			stream.Close()
		End Using

		DiagramLoader.NamesToPlace = New List(Of String)
		' Starts as every distinct name; registered names are removed after the loop.
		DiagramLoader.UnregisteredNames = New List(Of String)(names)

		' These flags let hasUnknown and isConsistent be set on the first hit only; later hits
		' just add to the counts.
		Dim firstUnknown As Boolean = True
		Dim firstMissing As Boolean = True

		Dim found As New List(Of String)
		' Example: with lines "A,B" and "B,C", A unregistered, B registered and in the view, and C
		' registered but not in the view, the result is unknownCount 1 and missingCount 2.
		' NamesToPlace holds A and C, UnregisteredNames holds A, hasUnknown is True and
		' isConsistent is False.
		For Each name As String In DiagramLoader.UnregisteredNames
			Dim node As LabelNode = ObjectRegistry.Current.FindObjectByName(name)

			' An unregistered name counts as both unknown and missing, and it is queued for
			' placement.
			If node Is Nothing Then
				If firstUnknown Then
					hasUnknown = True
					firstUnknown = False
				End If
				If firstMissing Then
					isConsistent = False
					firstMissing = False
				End If

				unknownCount += 1
				missingCount += 1
				DiagramLoader.NamesToPlace.Add(name)
			Else
				' A registered node that the current view lacks is missing but not unknown; either
				' way it is taken out of UnregisteredNames.
				If Not MainForm.Instance.CurrentView.ContainsItem(node) Then
					If firstMissing Then
						isConsistent = False
						firstMissing = False
					End If
					missingCount += 1
					DiagramLoader.NamesToPlace.Add(name)
				End If
				found.Add(name)
			End If
		Next
		' Removal happens after the loop, because removing from a list during For Each throws.
		' UnregisteredNames ends with only the unregistered names.
		For Each name As String In found
			DiagramLoader.UnregisteredNames.Remove(name)
		Next

		' Every pair needs a link in the current view, looked up by both names. This check is
		' separate from the name checks, so isConsistent can turn False even when every name is
		' present.
		For Each item As LinePair In DiagramLoader._pairs
			'有線の整合性チェック
			If MainForm.Instance.CurrentView.FindLinkByTitle(item.First, item.Second) Is Nothing Then
				isConsistent = False
			End If
		Next
	End Sub
	Public Shared Sub SetBatch(ByVal batch As CommandBatch)
		DiagramLoader._batch = batch
	End Sub
	''' <summary>
	''' Places every NamesToPlace node in columns inside Bounds, then adds a connection for every
	''' pair, and records all three batches as one history object. It relies on LoadFile having
	''' filled the shared lists and on Bounds being set.
	''' </summary>
	Public Shared Sub ApplyLayout()
		' The first pass finds the largest node width and height, so every slot has the same size.
		Dim maxWidth As Single = 0
		Dim maxHeight As Single = 0
		Dim node As LabelNode
		For Each name As String In DiagramLoader.NamesToPlace
			node = ObjectRegistry.Current.FindObjectByName(name)
			If maxWidth < CType(node, BoundedShape).Width Then
				maxWidth = CType(node, BoundedShape).Width
			End If
			If maxHeight < node.Height Then
				maxHeight = node.Height
			End If
		Next

		' x and y track the centre of the current slot.
		Dim x As Integer = DiagramLoader.Bounds.X
		Dim y As Integer = DiagramLoader.Bounds.Y
		Dim isFirst As Boolean = True
		Dim column As Integer = 1
		' Steps of 80 across and 50 down, widened to the largest node so that none overlap.
		Dim columnWidth As Integer = Math.Max(80, CInt(Math.Ceiling(maxWidth)))
		Dim rowHeight As Integer = Math.Max(50, CInt(Math.Ceiling(maxHeight)))

		Dim placeBatch As CommandBatch = New CommandBatch
		Dim item As LabelNode
		Dim area As Rectangle
		For Each name As String In DiagramLoader.NamesToPlace
			item = ObjectRegistry.Current.FindObjectByName(name)

			' Only the first node moves from the corner of Bounds to the centre of its slot.
			If isFirst Then
				x += CInt(Fix(maxWidth / 2))
				y += CInt(Fix(maxHeight / 2))

				isFirst = False
			End If

			area = New Rectangle(CInt(Fix(x - maxWidth / 2)), CInt(Fix(y - maxHeight / 2)), CInt(Fix(maxWidth)), CInt(Fix(maxHeight)))
			' Example: with Bounds (0,0,300,120) and a largest node of 60 by 40, columnWidth is 80
			' and rowHeight is 50. Slots centred at y=20 and y=70 fit. At y=120 the slot reaches
			' 140, past 120, so the node moves to x=110, y=20 and column becomes 2.
			If Not DiagramLoader.Bounds.Contains(area) Then
				x = DiagramLoader.Bounds.X + CInt(Fix(maxWidth / 2)) + column * columnWidth
				y = DiagramLoader.Bounds.Y + CInt(Fix(maxHeight / 2))

				column += 1
				' When the new column's right half-width would pass the right edge of Bounds,
				' placement goes back to the top of the first column and column resets to 1.
				If DiagramLoader.Bounds.X + DiagramLoader.Bounds.Width < x + CInt(Fix(maxWidth / 2)) Then
					x = DiagramLoader.Bounds.X + CInt(Fix(maxWidth / 2))
					y = DiagramLoader.Bounds.Y + CInt(Fix(maxHeight / 2))
					column = 1
				End If
			End If

			' Nodes are placed by their Caption, not by the name read from the file.
			placeBatch.AddNodeAt(item.Caption, x, y)
			' The next slot is rowHeight lower; whether it fits is checked when the next node
			' comes.
			y += rowHeight
		Next

		' Applied before the link loop, which looks up each pair's images with FindNodeByItem.
		placeBatch.Apply()

		Dim linkBatch As New CommandBatch
		Dim fromNode As LabelNode
		Dim toNode As LabelNode
		Dim fromImage As ImageObject
		Dim toImage As ImageObject
		' Each pair, repeated ones included, adds one connection command between the view images
		' of its two nodes.
		For Each pair As LinePair In DiagramLoader._pairs
			fromNode = ObjectRegistry.Current.FindObjectByName(pair.First)
			toNode = ObjectRegistry.Current.FindObjectByName(pair.Second)

			fromImage = MainForm.Instance.CurrentView.FindNodeByItem(fromNode)
			toImage = MainForm.Instance.CurrentView.FindNodeByItem(toNode)

			linkBatch.AddConnection(fromImage.Name, toImage.Name)
		Next

		linkBatch.Apply()
		'Save History
		Dim history As New CommandBatch
		' Order matters for the history: the batch from SetBatch, then placement, then links, all
		' inside one batch handed to UndoManager.
		history.Push(DiagramLoader._batch) 'All object
		history.Push(placeBatch) 'Object
		history.Push(linkBatch) 'New line
		UndoManager.Execute(history)
	End Sub

	''' <summary>
	''' Backing field for IsSelecting; set it through the property so the zoom state follows.
	''' </summary>
	Private Shared _isSelecting As Boolean = False
End Class
End Namespace
