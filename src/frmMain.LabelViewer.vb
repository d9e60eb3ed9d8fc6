' Shows post and reply status from the SAP control in colored labels, and drives a viewer that
' pages through label images. BuildLabelBatches gathers images into nested lists (one list per
' line item, one entry per package). SetLabelBatches stores those lists and resets the cursor. The
' Previous button moves that cursor back through StepBackward. The batch list, batch index, image
' index and the two direction flags are shared state. RefreshView is called after each of these
' changes.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub ApplyPostResult( _
        ByVal cPostInfo As SAPAIIControl.SAPPostInfo _
    )
        ' A Date left at its default value falls in year 1, so a timestamp that was never set
        ' counts as no post having been sent.
        If cPostInfo.TimeStamp.Year <> 1 Then
            lblSAPTx.Text = "Last Post Move..."
            lblSAPTx.ForeColor = Color.Black
            lblSAPTx.BackColor = Color.LimeGreen
            ' A status of 5 or less leaves the receive side marked as needing a post, 6 means
            ' completed, and any higher value (for example 7) is shown as "Result:7" in red.
            If cPostInfo.StatusCode > 5 Then
                Select Case cPostInfo.StatusCode
                    Case 6
                        lblSAPRx.Text = "Completed"
                        lblSAPRx.ForeColor = Color.Black
                        lblSAPRx.BackColor = Color.LimeGreen
                        txtSAPLastReply.Text = "All Records Posted and Validated with Success."
                        txtSAPLastReply.ForeColor = Color.Black
                        txtSAPLastReply.BackColor = Color.PaleGreen
                    Case Else
                        lblSAPRx.Text = "Result:" & cPostInfo.StatusCode.ToString
                        lblSAPRx.ForeColor = Color.White
                        lblSAPRx.BackColor = Color.Red
                End Select
            Else
                lblSAPRx.Text = "Needs Post!"
                lblSAPRx.ForeColor = Color.White
                lblSAPRx.BackColor = Color.Red
            End If
        Else
            lblSAPTx.Text = "Needs Post!"
            lblSAPTx.ForeColor = Color.White
            lblSAPTx.BackColor = Color.Red
        End If
    End Sub

    Private Sub ShowReply( _
        ByVal cReplyInfo As SAPAIIControl.SAPReplyInfo _
    )
        Dim strId As String
        ' A missing Id is replaced with a placeholder so that Trim and the concatenation below
        ' still produce readable text.
        If Not cReplyInfo.Id Is Nothing Then
            strId = cReplyInfo.Id
        Else
            strId = "#" & "Processing..."
        End If
        ' For example, Id "ABC " with MessageNum 3 displays "ABC(3):", then a new line, then the
        ' ExtCmd text.
        txtSAPLastReply.Text = Trim(strId) & "(" & CStr(cReplyInfo.MessageNum) & "):" & vbCrLf & cReplyInfo.ExtCmd
        Select Case cReplyInfo.ExtCmd
            Case AppControl.SapSC.code_SendOK
                txtSAPLastReply.ForeColor = Color.Black
                txtSAPLastReply.BackColor = Color.LimeGreen

            Case AppControl.SapSC.code_SendWarn
                txtSAPLastReply.ForeColor = Color.Black
                txtSAPLastReply.BackColor = Color.Yellow

            ' Error and fatal codes share the same red styling. Unrecognized codes fall to Case
            ' Else and are styled like warnings.
            Case AppControl.SapSC.code_SendError
                txtSAPLastReply.ForeColor = Color.White
                txtSAPLastReply.BackColor = Color.Red

            Case AppControl.SapSC.code_SendFatal
                txtSAPLastReply.ForeColor = Color.White
                txtSAPLastReply.BackColor = Color.Red

            Case Else
                txtSAPLastReply.ForeColor = Color.Black
                txtSAPLastReply.BackColor = Color.Yellow
        End Select
    End Sub


    Private Sub HandlePreviousClick( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
    ) Handles btnPreviousLabel.Click
        StepBackward()
    End Sub

    Private Sub HandleNextClick( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
    ) Handles btnNextLabel.Click
        NavigatePage()
    End Sub

    Private Sub RefreshPreview( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
    ) Handles btnCloseLabelViewer.Click
        ' Only hides the panel; the loaded batches and the current position are kept.
        pnlLabelViewer.Hide()
    End Sub


    Private Sub BuildLabelBatches( _
        ByVal cPkgList As DataTypes.OrderDetail _
    )
        Dim pPkgImgList As New List( _
            Of List(Of IO.MemoryStream) _
        )
        ' Each line item becomes one batch, and within it the packages keep their original order.
        For Each cLine As DataTypes.LineItemDetail In cPkgList.LineItems
            Dim cPkgImages As List(Of IO.MemoryStream) = New List( _
                Of IO.MemoryStream _
            )
            For Each cPkg As DataTypes.PackageDetail In cLine.Packages
                ' A package without images still adds a Nothing entry, so image positions stay
                ' aligned with package positions. Only the first image of each package is used.
                If cPkg.LabelImages IsNot Nothing Then
                    If cPkg.LabelImages.Count > 0 Then
                        cPkgImages.Add( _
                            cPkg.LabelImages.Item(0) _
                        )
                    Else
                        cPkgImages.Add(Nothing)
                    End If
                Else
                    cPkgImages.Add(Nothing)
                End If

            Next
            pPkgImgList.Add(cPkgImages)
        Next
        SetLabelBatches(pPkgImgList)
    End Sub

    Private Sub SetLabelBatches( _
        ByVal pImageList As List( _
            Of List(Of IO.MemoryStream) _
        ) _
    )
        _labelBatches = pImageList
        ' A null or empty list skips both branches below and reaches the full reset at the end.
        If Not _labelBatches Is Nothing Then
            If _labelBatches.Count > 0 Then
                _currentBatchIndex = 0
                _canGoBack = False
                If _labelBatches.Item(_currentBatchIndex) IsNot Nothing Then
                    If _labelBatches.Item(_currentBatchIndex).Count > 0 Then
                        _currentImageIndex = 0
                        ' Forward stays possible unless the cursor is on the last image of the
                        ' last batch. Three batches with two images in the first gives True; one
                        ' batch holding one image gives False.
                        _canGoForward = _currentBatchIndex <> _labelBatches.Count - 1 OrElse _
                            _currentImageIndex <> _labelBatches.Item(_currentBatchIndex).Count - 1
                        RefreshView()
                        Return
                    End If
                End If
                ' The first batch is null or empty here. The image index is set to 0 anyway, and
                ' forward depends only on whether more batches follow.
                _currentImageIndex = 0
                _canGoForward = _currentBatchIndex <> _labelBatches.Count - 1
                RefreshView()
                Return
            End If
        End If
        _currentBatchIndex = 0
        _currentImageIndex = 0
        _canGoBack = False
        _canGoForward = False
        RefreshView()
    End Sub

    Private Sub StepBackward()
        If _currentBatchIndex >= 0 Then
            ' This is set before the branch, so every path through it enables forward.
            _canGoForward = True
            ' Within a batch, the cursor steps back one image. At image 0 it moves to the last
            ' image of the previous batch: from batch 1 image 0, with batch 0 holding 4 images, it
            ' lands on batch 0 image 3, and back stays True.
            If _currentImageIndex > 0 Then
                _currentImageIndex = _currentImageIndex - 1
                _canGoBack = _currentBatchIndex > 0 OrElse _currentImageIndex > 0
            ElseIf _currentBatchIndex > 0 Then
                _currentBatchIndex = _currentBatchIndex - 1
                _currentImageIndex = _labelBatches.Item(_currentBatchIndex).Count - 1
                _canGoBack = _currentBatchIndex > 0 OrElse _currentImageIndex > 0
            Else
                _canGoBack = False
            End If
            RefreshView()
        End If
    End Sub

End Class
