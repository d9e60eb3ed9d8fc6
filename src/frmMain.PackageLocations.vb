' Lets the user step through batches of label images and binds package details to a grid.
' _labelBatches holds a list of batches, each a list of image streams, and _currentBatchIndex and
' _currentImageIndex mark the current position. NavigatePage moves that position forward, sets the
' _canGoBack and _canGoForward flags, and then calls RefreshView, which turns the flags and
' indices into button states, the picture and the status text. ApplyFormLayout sets a form's
' window style from stored values. PackageLocationView wraps a location and an optional package as
' string properties, and its shared column table produces matching grid columns.
Imports System.IO
Imports Holders

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves forward one position and picks one of three cases: the next image in the current
    ''' batch, the first slot of the next batch, or no move at the end. Nothing happens, not even a
    ''' refresh, unless the batch index is at least the stored threshold.
    ''' </summary>
    Private Sub NavigatePage()
        If _currentBatchIndex >= EmbeddedDataReader.ReadInt32(6740) Then
            ' The back flag is set from a stored value before any move, so every case under the
            ' guard gets the same back state.
            _canGoBack = (EmbeddedDataReader.ReadInt32(6744) <> 0)

            ' Checks whether the current batch still has an image after the current index,
            ' measured against the count less a stored offset.
            If (_currentImageIndex < _labelBatches(_currentBatchIndex).Count - EmbeddedDataReader.ReadInt32(6748)) Then
                _currentImageIndex = _currentImageIndex + EmbeddedDataReader.ReadInt32(6752)
                If (_currentBatchIndex <> _labelBatches.Count - EmbeddedDataReader.ReadInt32(6756) OrElse _currentImageIndex <> _labelBatches(_currentBatchIndex).Count - EmbeddedDataReader.ReadInt32(6760)) Then
                    _canGoForward = (EmbeddedDataReader.ReadInt32(6764) <> 0)
                Else
                    _canGoForward = (EmbeddedDataReader.ReadInt32(6768) <> 0)
                End If

            ElseIf (_currentBatchIndex < _labelBatches.Count - EmbeddedDataReader.ReadInt32(6772)) Then
                ' Second case: the current batch is used up but a later batch exists, so the batch
                ' index moves on and the image index is reset below.
                _currentBatchIndex = _currentBatchIndex + EmbeddedDataReader.ReadInt32(6776)
                ' The new batch may be too small to hold an image; in that case, the image index
                ' takes a stored value and only the batch position decides the forward flag.
                If _labelBatches(_currentBatchIndex).Count > EmbeddedDataReader.ReadInt32(6780) Then
                    _currentImageIndex = EmbeddedDataReader.ReadInt32(6784)
                    If _currentBatchIndex = _labelBatches.Count - EmbeddedDataReader.ReadInt32(6788) AndAlso _currentImageIndex = _labelBatches(_currentBatchIndex).Count - EmbeddedDataReader.ReadInt32(6792) Then
                        _canGoForward = (EmbeddedDataReader.ReadInt32(6800) <> 0)
                    Else
                        _canGoForward = (EmbeddedDataReader.ReadInt32(6796) <> 0)
                    End If
                Else
                    _currentImageIndex = EmbeddedDataReader.ReadInt32(6804)
                    ' Forward stays enabled while batches remain after this one, even though this
                    ' batch shows no image.
                    _canGoForward = (_currentBatchIndex <> _labelBatches.Count - EmbeddedDataReader.ReadInt32(6808))
                End If

            Else
                ' Third case: there is no later image or batch, so the indices stay as they are
                ' and only the forward flag changes.
                _canGoForward = (EmbeddedDataReader.ReadInt32(6812) <> 0)
            End If

            ' Without this refresh, the buttons and picture would still show the old position.
            RefreshView()

        End If
    End Sub


    Private Sub RefreshView()

        Dim xControlText As String = EmbeddedStringReader.ReadString(29538)

        ' Each button is enabled when its flag, as 1 or 0, equals the stored value.
        btnPreviousLabel.Enabled = (If(_canGoBack, 1, 0) = EmbeddedDataReader.ReadInt32(6816))
        btnNextLabel.Enabled = (If(_canGoForward, 1, 0) = EmbeddedDataReader.ReadInt32(6820))

        If (_currentBatchIndex >= EmbeddedDataReader.ReadInt32(6824)) Then

            ' For example, batch index 2 of 5 batches passes 2 plus the stored offset, and 5, to
            ' the format string.
            xControlText = xControlText & String.Format(EmbeddedStringReader.ReadString(29553), _currentBatchIndex + EmbeddedDataReader.ReadInt32(6828), _labelBatches.Count)
            If (_currentImageIndex >= EmbeddedDataReader.ReadInt32(6832)) Then

                xControlText = xControlText & String.Format(EmbeddedStringReader.ReadString(29594), _currentImageIndex + EmbeddedDataReader.ReadInt32(6836), _labelBatches(_currentBatchIndex).Count)
                ' A Nothing entry stands for a slot with no image, handled below.
                Dim imageStream As MemoryStream = _labelBatches.Item(_currentBatchIndex).Item(_currentImageIndex)

                If imageStream IsNot Nothing Then
                    picLabel.Image = Image.FromStream(imageStream)
                Else
                    picLabel.Image = Nothing
                    ' A missing stream clears the picture and adds a stored note to the status, so
                    ' the slot is still counted and shown.
                    xControlText = xControlText & EmbeddedStringReader.ReadString(29635)
                End If
            Else
                ' An image index below the threshold gets a stored message and no picture.
                xControlText = xControlText & EmbeddedStringReader.ReadString(29646)
                picLabel.Image = Nothing
            End If

        Else
            ' With no batch selected, both buttons take fixed stored values that override the
            ' flags set above.
            xControlText = xControlText & EmbeddedStringReader.ReadString(22025)
            btnPreviousLabel.Enabled = (EmbeddedDataReader.ReadInt32(6840) <> 0)
            btnNextLabel.Enabled = (EmbeddedDataReader.ReadInt32(6844) <> 0)
            picLabel.Image = Nothing
        End If

        ' The text is assigned once, after every branch has added its part.
        lblLabelStatus.Text = xControlText

    End Sub

    ''' <summary>
    ''' Acts only on the form it is given and never touches frmMain's own fields, so it can style
    ''' any form before that form is shown.
    ''' </summary>
    Private Sub ApplyFormLayout(ByVal f As Form)
        f.AutoScaleMode = CType(EmbeddedDataReader.ReadInt32(6848), AutoScaleMode)
        f.FormBorderStyle = CType(EmbeddedDataReader.ReadInt32(6852), FormBorderStyle)
        f.MaximizeBox = (EmbeddedDataReader.ReadInt32(6856) <> 0)
        f.MinimizeBox = (EmbeddedDataReader.ReadInt32(6860) <> 0)
        f.ControlBox = (EmbeddedDataReader.ReadInt32(6864) <> 0)
        f.StartPosition = CType(EmbeddedDataReader.ReadInt32(6868), FormStartPosition)
        f.WindowState = CType(EmbeddedDataReader.ReadInt32(6872), FormWindowState)
    End Sub

    Partial Public Class PackageLocationView

        ''' <summary>
        ''' Eleven column definitions, each giving header text, data property name, width and
        ''' alignment; the array order sets the grid's column order. Two entries use the same string
        ''' for the header and the property name.
        ''' </summary>
        Private Shared ReadOnly Columns() As ColumnBuilder _
         = {New ColumnBuilder(EmbeddedStringReader.ReadString(29682), EmbeddedStringReader.ReadString(29682), EmbeddedDataReader.ReadInt32(6916), CType(EmbeddedDataReader.ReadInt32(6920), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29699), EmbeddedStringReader.ReadString(29712), EmbeddedDataReader.ReadInt32(6928), CType(EmbeddedDataReader.ReadInt32(6932), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29727), EmbeddedStringReader.ReadString(29742), EmbeddedDataReader.ReadInt32(6940), CType(EmbeddedDataReader.ReadInt32(6944), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29755), EmbeddedStringReader.ReadString(22183), EmbeddedDataReader.ReadInt32(6952), CType(EmbeddedDataReader.ReadInt32(6956), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29774), EmbeddedStringReader.ReadString(29774), EmbeddedDataReader.ReadInt32(6964), CType(EmbeddedDataReader.ReadInt32(6968), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29783), EmbeddedStringReader.ReadString(29812), EmbeddedDataReader.ReadInt32(6976), CType(EmbeddedDataReader.ReadInt32(6980), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29817), EmbeddedStringReader.ReadString(29830), EmbeddedDataReader.ReadInt32(6988), CType(EmbeddedDataReader.ReadInt32(6992), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29837), EmbeddedStringReader.ReadString(29858), EmbeddedDataReader.ReadInt32(7000), CType(EmbeddedDataReader.ReadInt32(7004), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29875), EmbeddedStringReader.ReadString(29910), EmbeddedDataReader.ReadInt32(7012), CType(EmbeddedDataReader.ReadInt32(7016), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29923), EmbeddedStringReader.ReadString(29942), EmbeddedDataReader.ReadInt32(7024), CType(EmbeddedDataReader.ReadInt32(7028), DataGridViewContentAlignment)), _
             New ColumnBuilder(EmbeddedStringReader.ReadString(29957), EmbeddedStringReader.ReadString(20270), EmbeddedDataReader.ReadInt32(7036), CType(EmbeddedDataReader.ReadInt32(7040), DataGridViewContentAlignment))}

        ''' <summary>
        ''' Calls CreateColumn once per entry, in the order of Columns.
        ''' </summary>
        Public Shared Function GetDataGridViewColumns() As DataGridViewColumn()

            Dim newColList As New List(Of DataGridViewColumn)
            For Each ocolDef As ColumnBuilder In Columns
                newColList.Add(ocolDef.CreateColumn())
            Next

            Return newColList.ToArray()
        End Function

        ''' <summary>
        ''' Pkg may be Nothing; each property then returns a fallback string instead of throwing.
        ''' </summary>
        Public Sub New(ByVal Location As String, ByVal Pkg As DataTypes.PackageDetail)
            _location = Location
            _package = Pkg
        End Sub

        Private ReadOnly _location As String

        Public ReadOnly Property Location() As String
            Get
                Return _location
            End Get

        End Property

        Private ReadOnly _package As DataTypes.PackageDetail

        Public ReadOnly Property [DocNum]() As String
            Get
                ' Unlike the other properties, DocNum returns a stored string rather than an empty
                ' one when there is no package.
                If _package Is Nothing Then Return EmbeddedStringReader.ReadString(29669)

                Return _package.DocNum
            End Get
        End Property

        Public ReadOnly Property [LineNum]() As String
            Get
                If _package Is Nothing Then Return "" Else Return _package.LineNum.ToString()
            End Get
        End Property

        Public ReadOnly Property [ProductId]() As String
            Get
                If _package Is Nothing Then Return "" Else Return _package.ProductId
            End Get
        End Property

        Public ReadOnly Property [GTIN]() As String
            Get
                If _package Is Nothing Then Return ""
                Return _package.GTINValue.ToString()
            End Get
        End Property

        Public ReadOnly Property [DeliveryCartonNum]() As String
            Get
                If _package Is Nothing Then Return ""

                Return _package.DeliveryCartonNum.ToString()
            End Get
        End Property

        Public ReadOnly Property LineItemPkgNum() As String
            Get
                If _package Is Nothing Then Return ""

                Return _package.LineItemPkgNum.ToString()
            End Get
        End Property

        Public ReadOnly Property ExpQty() As String
            Get
                If _package Is Nothing Then Return ""

                ' Only _package is checked for Nothing here, not LineItem.
                Return _package.LineItem.ExpQty.ToString()
            End Get
        End Property

        Public ReadOnly Property SGTIN96Tag() As String
            Get
                If _package Is Nothing Then Return ""

                ' Tag values are optional; a missing one shows as empty rather than throwing.
                If _package.SGTIN96Value Is Nothing Then Return ""

                Return _package.SGTIN96Value.GetEncodingString()
            End Get
        End Property

        Public ReadOnly Property SSCC96Tag() As String
            Get
                If _package Is Nothing Then Return ""

                If _package.SSCC96Value Is Nothing Then Return ""

                Return _package.SSCC96Value.GetEncodingString()
            End Get
        End Property

        Public ReadOnly Property [SAPReplyMsgNum]() As String
            Get
                If _package Is Nothing Then Return ""
                ' Reply numbers below the stored threshold show as blank.
                If _package.SAPReplyMsgNum < EmbeddedDataReader.ReadInt32(6896) Then Return ""

                Return _package.SAPReplyMsgNum.ToString()
            End Get
        End Property

        Partial Private NotInheritable Class ColumnBuilder
            ''' <summary>
            ''' Plain public fields, read by CreateColumn to build each grid column.
            ''' </summary>
            Public HeaderText As String
            Public DataPropertyName As String
            Public Width As Integer
            Public Alignment As DataGridViewContentAlignment

            Public Sub New(ByVal headerTextValue As String, ByVal propertyName As String, ByVal columnWidth As Integer, ByVal columnAlignment As DataGridViewContentAlignment)
                Me.HeaderText = headerTextValue
                Me.DataPropertyName = propertyName
                Me.Width = columnWidth
                Me.Alignment = columnAlignment
            End Sub
        End Class
    End Class

End Class
