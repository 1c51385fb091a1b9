Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace App.Model
    ''' <summary>
    ''' Symbol node with an icon and an outlined caption. Position and state delegate to Item.
    ''' Without Item, the Active, Enabled and Selected getters return defaults, but the setters,
    ''' CenterX/CenterY and IsHidden need it.
    ''' </summary>
    <ComVisible(True)> _
    Public Class LabelNode
        Inherits BoundedShape
        Public Const DefaultSize As Integer = 30

        ''' <summary>
        ''' Supplies the six icon images, the caption alignment and the OwnerTitle and OwnerSubtitle
        ''' values. Both constructors dereference it and no member checks it for Nothing, so a node
        ''' always needs one. Clone shares the same instance rather than copying it.
        ''' </summary>
        Private m_SymbolData As SymbolImageData
        ''' <summary>
        ''' Holds position and state for the node. CenterX, CenterY, IsHidden, the three setters and
        ''' Draw dereference it directly, so those calls fail while it is Nothing.
        ''' </summary>
        Private m_Item As ImageObject
        Private m_Caption As String
        Private m_Label As String
        Private m_DisplayLabel As String
        Private m_Subtitle As String
        Private m_UseLabel As Boolean
        ''' <summary>
        ''' Only stored and returned by LabelText. Draw takes its caption from Item.GetLabel(True),
        ''' not from this field or from GetText.
        ''' </summary>
        Private m_LabelText As String
        ''' <summary>
        ''' Set only when Draw rebuilds the caption bitmap. Draw uses it to place the bitmap, and
        ''' HitRegion uses it to size the label box, so both follow the most recent measurement.
        ''' </summary>
        Private m_TextSize As SizeF
        Private m_CenterFormat As StringFormat
        ''' <summary>
        ''' Copied from the symbol data at construction. Draw and HitRegion act only on Center and
        ''' Bottom; any other value draws no caption.
        ''' </summary>
        Protected m_Alignment As Alignment
        ''' <summary>
        ''' Rebuilt on each HitRegion read when the alignment is Center or Bottom. For any other
        ''' alignment the previous value is unioned again.
        ''' </summary>
        Private m_LabelRegion As Region
        ''' <summary>
        ''' Centered both ways and passed to AddString, so the caption path is centered on the
        ''' origin point given there.
        ''' </summary>
        Private m_TextFormat As StringFormat
        Private m_PenBG As Pen
        ''' <summary>
        ''' Caption bitmap, together with the text, selection and enabled state it was built from.
        ''' Those three fields are the cache key that Draw compares.
        ''' </summary>
        Private m_CachedImage As Bitmap
        Private m_CachedText As String
        Private m_CachedSelected As Boolean
        Private m_CachedEnabled As Boolean
        ''' <summary>
        ''' Prefix and Suffix are only stored. Nothing shown here reads them when building text.
        ''' </summary>
        Private m_Prefix As String
        Private m_Suffix As String

        Public Overrides Property Caption As String
            Get
                Return m_Caption
            End Get
            Set(ByVal value As String)
                m_Caption = value
            End Set
        End Property

        ''' <summary>
        ''' While UseLabel is True, DisplayLabel mirrors Label and its own setter is ignored.
        ''' Otherwise the two are independent.
        ''' </summary>
        Public Property Label As String
            Get
                Return m_Label
            End Get
            Set(ByVal value As String)
                m_Label = value
                If m_UseLabel Then
                    m_DisplayLabel = value
                End If
            End Set
        End Property

        Public Property DisplayLabel As String
            Get
                Return m_DisplayLabel
            End Get
            Set(ByVal value As String)
                If Not m_UseLabel Then
                    m_DisplayLabel = value
                End If
            End Set
        End Property

        Public Property Subtitle As String
            Get
                Return m_Subtitle
            End Get
            Set(ByVal value As String)
                m_Subtitle = value
            End Set
        End Property

        Public Property UseLabel As Boolean
            Get
                Return m_UseLabel
            End Get
            Set(ByVal value As Boolean)
                ' Turning UseLabel on copies Label over DisplayLabel; turning it off keeps the
                ' current value.
                m_UseLabel = value
                If m_UseLabel Then
                    m_DisplayLabel = m_Label
                End If
            End Set
        End Property

        Public Property LabelText As String
            Get
                Return m_LabelText
            End Get
            Set(ByVal value As String)
                m_LabelText = value
            End Set
        End Property

        Public Property Item As ImageObject
            Get
                Return m_Item
            End Get
            Set(ByVal value As ImageObject)
                m_Item = value
            End Set
        End Property

        ''' <summary>
        ''' Active is mapped onto Item.Highlighted. A node without an Item reads as active, so icon
        ''' methods choose the color image for it whenever Enabled is also True.
        ''' </summary>
        Public Overrides Property Active As Boolean
            Get
                Dim result As Boolean = False
                If Item Is Nothing Then
                    result = True
                Else
                    result = Item.Highlighted
                End If
                Return result
            End Get
            Set(ByVal value As Boolean)
                Item.Highlighted = value
            End Set
        End Property

        ''' <summary>
        ''' Enabled is mapped onto Item.Visible rather than a field of its own. It therefore changes
        ''' both the icon choice and the halo alpha.
        ''' </summary>
        Public Overrides Property Enabled As Boolean
            Get
                Dim result As Boolean = False
                If Item Is Nothing Then
                    result = True
                Else
                    result = Item.Visible
                End If
                Return result
            End Get
            Set(ByVal value As Boolean)
                Item.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike Active and Enabled, Selected defaults to False when there is no Item.
        ''' </summary>
        Public Overrides Property Selected As Boolean
            Get
                Dim result As Boolean = False
                If Item Is Nothing Then
                    result = False
                Else
                    result = Item.Selected
                End If
                Return result
            End Get
            Set(ByVal value As Boolean)
                Item.Selected = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden exactly when the Item reports itself detached.
        ''' </summary>
        Public Overrides ReadOnly Property IsHidden As Boolean
            Get
                Return Item.IsDetached
            End Get
        End Property

        ''' <summary>
        ''' Position lives in Item. Setting CenterX or CenterY moves the Item, and reading them
        ''' reports its current center.
        ''' </summary>
        Public Overrides Property CenterX As Single
            Get
                Return Item.CenterX
            End Get
            Set(ByVal value As Single)
                Item.CenterX = value
            End Set
        End Property

        Public Overrides Property CenterY As Single
            Get
                Return Item.CenterY
            End Get
            Set(ByVal value As Single)
                Item.CenterY = value
            End Set
        End Property

        Private ReadOnly Property HaloPen As Pen
            Get
                ' A new Pen is built on every read. Disabled nodes get alpha 100.
                Dim c As Color = Color.White
                If Not Enabled Then
                    c = Color.FromArgb(100, CInt(c.R), CInt(c.G), CInt(c.B))
                End If
                Return New Pen(c, 3.0F)
            End Get
        End Property

        Public Property Prefix As String
            Get
                Return m_Prefix
            End Get
            Set(ByVal value As String)
                m_Prefix = value
            End Set
        End Property

        Public Property Suffix As String
            Get
                Return m_Suffix
            End Get
            Set(ByVal value As String)
                m_Suffix = value
            End Set
        End Property

        ''' <summary>
        ''' Both owner values are read straight from the shared symbol data on each access.
        ''' </summary>
        Public ReadOnly Property OwnerTitle As String
            Get
                Return m_SymbolData._initialName
            End Get
        End Property

        Public ReadOnly Property OwnerSubtitle As String
            Get
                Return m_SymbolData._currentText
            End Get
        End Property

        Private ReadOnly Property CenterFormat As StringFormat
            Get
                ' Created once, on first use.
                If m_CenterFormat Is Nothing Then
                    m_CenterFormat = New StringFormat()
                    m_CenterFormat.Alignment = StringAlignment.Center
                    m_CenterFormat.LineAlignment = StringAlignment.Center
                End If
                Return m_CenterFormat
            End Get
        End Property

        Public Sub DrawIconLeft(ByVal g As Graphics, ByVal x As Single, ByVal y As Single)
            ' Color image only when both Enabled and Active, otherwise the gray one, drawn at the
            ' color image's size.
            If Enabled AndAlso Active Then
                g.DrawImage(m_SymbolData._largeImage, x, y, CSng(m_SymbolData._largeImage.Width), CSng(m_SymbolData._largeImage.Height))
                Return
            End If
            g.DrawImage(m_SymbolData._largeGrayImage, x, y, CSng(m_SymbolData._largeImage.Width), CSng(m_SymbolData._largeImage.Height))
        End Sub

        ''' <summary>
        ''' Uses the same choice rule as DrawIconLeft but with the medium images. The gray image is
        ''' drawn at the color image's size.
        ''' </summary>
        Public Sub DrawIconRight(ByVal g As Graphics, ByVal x As Single, ByVal y As Single)
            If Enabled AndAlso Active Then
                g.DrawImage(m_SymbolData._mediumImage, x, y, CSng(m_SymbolData._mediumImage.Width), CSng(m_SymbolData._mediumImage.Height))
                Return
            End If
            g.DrawImage(m_SymbolData._mediumGrayImage, x, y, CSng(m_SymbolData._mediumImage.Width), CSng(m_SymbolData._mediumImage.Height))
        End Sub

        ''' <summary>
        ''' Same rule again with the small images, so all three sizes switch color and gray
        ''' together.
        ''' </summary>
        Public Sub DrawIcon(ByVal g As Graphics, ByVal x As Single, ByVal y As Single)
            If Enabled AndAlso Active Then
                g.DrawImage(m_SymbolData._smallImage, x, y, CSng(m_SymbolData._smallImage.Width), CSng(m_SymbolData._smallImage.Height))
                Return
            End If
            g.DrawImage(m_SymbolData._smallGrayImage, x, y, CSng(m_SymbolData._smallImage.Width), CSng(m_SymbolData._smallImage.Height))
        End Sub

        ''' <summary>
        ''' Draws the large icon at the top-left corner first and then the cached caption bitmap.
        ''' The caption is therefore painted over the icon where they overlap.
        ''' </summary>
        Public Overrides Sub Draw(ByVal g As Graphics, ByVal useDisplay As Boolean)
            Dim drawLeft, drawTop, midX, midY, drawBottom As Single
            ' useDisplay picks display coordinates; otherwise model coordinates are used.
            If useDisplay Then
                drawLeft = DisplayLeft
                drawTop = DisplayTop
                midX = DisplayCenterX
                midY = MyBase.DisplayCenterY
                drawBottom = DisplayBottom
            Else
                drawLeft = MyBase.Left
                drawTop = Top
                midX = CenterX
                midY = CenterY
                drawBottom = MyBase.Bottom
            End If
            DrawIconLeft(g, drawLeft, drawTop)

            ' Item must be set here, because the caption text comes from the Item and not from
            ' this node's own label fields.
            Dim labelText As String = Item.GetLabel(True)
            ' The caption bitmap is rebuilt only when the text, selection or enabled state
            ' changes.
            If m_CachedImage Is Nothing OrElse m_CachedText <> labelText OrElse m_CachedSelected <> Me.Selected OrElse m_CachedEnabled <> Enabled Then
                ' The bitmap size comes from this measurement. The glyph path below is built
                ' separately with em size 13.
                m_TextSize = g.MeasureString(labelText, New Font("MS PGothic", 10.0F))
                Dim path As New GraphicsPath()
                ' The path is centered on half the measured size, so the text sits in the middle
                ' of a bitmap of that size.
                path.AddString(labelText, New FontFamily("MS PGothic"), 0, 13.0F, New Point(CInt(Fix(m_TextSize.Width / 2)), CInt(Fix(m_TextSize.Height / 2))), m_TextFormat)
                ' A zero measured size leaves the cache Nothing, and no caption is drawn.
                If m_TextSize.Width <> 0 OrElse m_TextSize.Height <> 0 Then
                    ' Fix truncates toward zero, so a measured width of 40.7 gives a 40-pixel
                    ' bitmap. The premultiplied ARGB bitmap starts fully transparent, so only the
                    ' halo and glyphs are opaque.
                    m_CachedImage = New Bitmap(CInt(Fix(m_TextSize.Width)), CInt(Fix(m_TextSize.Height)), PixelFormat.Format32bppPArgb)
                    Dim imageGraphics As Graphics = Graphics.FromImage(m_CachedImage)
                    imageGraphics.SmoothingMode = SmoothingMode.HighQuality
                    imageGraphics.CompositingQuality = CompositingQuality.HighSpeed
                    ' The 3px halo outline is drawn before the fill, so it shows around the
                    ' glyphs.
                    imageGraphics.DrawPath(HaloPen, path)
                    ' The fill uses the base class TextBrush. Changing that brush alone does not
                    ' rebuild the cache, because the brush is not part of the cache key.
                    imageGraphics.FillPath(MyBase.TextBrush, path)
                    imageGraphics.Dispose()
                Else
                    m_CachedImage = Nothing
                End If
                ' The key is updated even when no bitmap was made. An empty caption is therefore
                ' not measured again until the text, selection or enabled state changes.
                m_CachedText = labelText
                m_CachedSelected = Me.Selected
                m_CachedEnabled = Enabled
            End If

            If m_CachedImage IsNot Nothing Then
                ' Only Center and Bottom draw a caption. Example: midX 100, text width 40 draws at
                ' x 80.
                If m_Alignment = Alignment.Center Then
                    g.DrawImage(m_CachedImage, CInt(Fix(midX - m_TextSize.Width / 2)), CInt(Fix(midY - m_TextSize.Height / 2)), New Rectangle(0, 0, m_CachedImage.Width, m_CachedImage.Height), GraphicsUnit.Pixel)
                    Return
                End If
                If m_Alignment = Alignment.Bottom Then
                    ' Bottom alignment places the bitmap's lower edge on the node's bottom.
                    ' Example: drawBottom 200 and text height 16 give y 184.
                    g.DrawImage(m_CachedImage, CInt(Fix(midX - m_TextSize.Width / 2)), CInt(Fix(drawBottom - m_TextSize.Height)), New Rectangle(0, 0, m_CachedImage.Width, m_CachedImage.Height), GraphicsUnit.Pixel)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The aspect ratio comes from the node's Width and Height, not from the image. Equal sides
        ''' take the Else branch and fill the square with no offset. Example: a 40x20 node in 30
        ''' gives fitHeight 15, and y moves by 7.5.
        ''' </summary>
        Public Sub DrawFitted(ByVal g As Graphics, ByVal x As Single, ByVal y As Single, ByVal size As Integer)
            Dim fitWidth, fitHeight As Single
            ' Centers the icon in a size-square. Example: 20x40 in 30 gives fitWidth 15, and x
            ' moves by 7.5.
            If MyBase.Width < Height Then
                fitWidth = size * MyBase.Width / Height
                fitHeight = size
                x += (size - fitWidth) / 2
            Else
                fitWidth = size
                fitHeight = size * Height / MyBase.Width
                y += (size - fitHeight) / 2
            End If
            g.DrawImage(If(Enabled AndAlso Active, m_SymbolData._largeImage, m_SymbolData._largeGrayImage), x, y, fitWidth, fitHeight)
        End Sub

        Public Overrides ReadOnly Property HitRegion As Region
            Get
                ' The label box is padded by 5. m_TextSize comes from the last Draw, so it is zero
                ' before the first one.
                Dim margin As Integer = 5
                ' Always uses display coordinates, whatever coordinates Draw last used. The result
                ' is the base region plus the label box.
                Dim hitArea As Region = MyBase.HitRegion
                If m_Alignment = Alignment.Center Then
                    ' Example: DisplayCenterX 100 with 40x16 text gives a box left edge of 100 -
                    ' 20 - 5 = 75 and a width of 50.
                    m_LabelRegion = New Region(New RectangleF(DisplayCenterX - m_TextSize.Width / 2 - margin, MyBase.DisplayCenterY - m_TextSize.Height / 2 - margin, m_TextSize.Width + margin * 2, m_TextSize.Height + margin * 2))
                ElseIf m_Alignment = Alignment.Bottom Then
                    m_LabelRegion = New Region(New RectangleF(DisplayCenterX - m_TextSize.Width / 2 - margin, DisplayBottom - m_TextSize.Height - margin, m_TextSize.Width + margin * 2, m_TextSize.Height + margin * 2))
                End If
                hitArea.Union(m_LabelRegion)
                Return hitArea
            End Get
        End Property

        ''' <summary>
        ''' data must not be Nothing, because its large image is read for the size before the other
        ''' constructor runs.
        ''' </summary>
        Public Sub New(ByVal data As SymbolImageData, ByVal caption As String, ByVal label As String, ByVal displayLabel As String, ByVal subtitle As String, ByVal labelText As String)
            ' The node size defaults to the source image size.
            Me.New(data, caption, label, displayLabel, subtitle, labelText, data._largeImage.Width, data._largeImage.Height)
        End Sub

        Public Sub New(ByVal data As SymbolImageData, ByVal caption As String, ByVal label As String, ByVal displayLabel As String, ByVal subtitle As String, ByVal labelText As String, ByVal imageWidth As Integer, ByVal imageHeight As Integer)
            MyBase.New(imageWidth, imageHeight)
            m_SymbolData = data
            m_Caption = caption
            m_Label = label
            m_DisplayLabel = displayLabel
            m_Subtitle = subtitle
            ' UseLabel starts True only when label equals displayLabel.
            m_UseLabel = (label = displayLabel)
            m_LabelText = labelText
            m_Alignment = m_SymbolData._alignment
            ' Copies the generic default format, so changing the alignment here does not affect
            ' the shared default.
            m_TextFormat = New StringFormat(StringFormat.GenericDefault)
            m_TextFormat.Alignment = StringAlignment.Center
            m_TextFormat.LineAlignment = StringAlignment.Center
        End Sub

        Public Function Clone() As LabelNode
            ' The copy shares m_SymbolData. Item, Prefix, Suffix and the caption cache are not
            ' copied.
            Dim copy As New LabelNode(m_SymbolData, Me.Caption, Label, DisplayLabel, Subtitle, LabelText)
            ' The constructor derives UseLabel from the equality of the two labels. Assigning it
            ' afterwards restores the source's flag even when its labels happen to be equal but
            ' the flag was False.
            copy.UseLabel = UseLabel
            Return copy
        End Function

        Public Shared Function ParentName(ByVal name As String) As String
            ' Text before the last dot: "a.b.c" gives "a.b". A name without a dot makes Substring
            ' throw.
            Return name.Substring(0, name.LastIndexOf("."))
        End Function

        Public Function GetText() As String
            ' Defaults to DisplayMode.Both on a single line, with no line feed before the
            ' bracketed subtitle.
            Return GetText(False, DisplayMode.Both)
        End Function

        ''' <summary>
        ''' ラベル代表文字列取得
        ''' </summary>
        ''' <param name="isAbbr">適用有無</param>
        ''' <param name="displayState">期待表示状態</param>
        ''' <returns>表示文字列</returns>
        ''' <remarks></remarks>
        Public Function GetText(ByVal isAbbr As Boolean, ByVal displayState As DisplayMode) As String
            ' Starts as "", so any DisplayMode not handled below returns an empty string.
            Dim result As String = ""

            Dim inner As String = ""
            ' Example with DisplayLabel "Pump" and Subtitle "P1": Skelton gives "Pump", Abbr gives
            ' "P1", Both gives "Pump[P1]", or "Pump" vbLf "[P1]" when isAbbr. Other modes return
            ' "".
            Select Case displayState
                Case DisplayMode.Skelton
                    result = Me.DisplayLabel
                Case DisplayMode.Abbr
                    ' Abbr falls back to DisplayLabel when there is no subtitle. An empty Subtitle
                    ' therefore behaves the same as Skelton.
                    If Me.Subtitle Is Nothing OrElse Me.Subtitle = "" Then
                        result = Me.DisplayLabel
                    Else
                        result = Me.Subtitle
                    End If
                Case DisplayMode.Both
                    If Me.Subtitle Is Nothing OrElse Me.Subtitle = "" Then
                        inner = ""
                    Else
                        inner = "[" & Me.Subtitle & "]"
                    End If

                    ' With no subtitle, inner is "". Here "Pump" therefore gives "Pump" followed
                    ' by a trailing line feed.
                    If isAbbr Then
                        result = Me.DisplayLabel & vbLf & inner
                    Else
                        result = Me.DisplayLabel & inner
                    End If
            End Select

            ' Only Skelton or Abbr can leave result as Nothing, through a DisplayLabel of Nothing.
            ' The concatenation in Both already turns Nothing into "".
            If result Is Nothing Then
                result = ""
            End If

            Return result
        End Function

    End Class

End Namespace
