' The ShippingManager partial adds a debug log writer, a file archiver, an event record type, and
' a tracker that holds an order's packages in one unscanned list plus a series of queues and
' single slots. AddOrderPackages fills AllPackages from every line item and sets the expected
' count. MatchScannedTag then moves one unscanned package with the scanned GTIN into LastMatched
' and MatchedQueue. FindPackageByTag searches the other stages by tag. The count and status
' properties work out completion from what is left in those stages, and the describe methods
' render the stages as text through AppendPackageSection.
Imports Holders

Partial Public Class ShippingManager

    ''' <summary>
    ''' The Conditional attribute drops every call to this method from the build unless the
    ''' INCLUDE_LogMessage symbol is defined where it is called.
    ''' </summary>
    <Conditional("INCLUDE_LogMessage")>
    Private Sub WriteLogEntry(Folder As String, Name As String, TimeStamp As DateTime, Message As String)
        ' The file name embeds the formatted timestamp, so entries with the same Name and the same
        ' formatted value append to one file.
        Dim FileName As String = Name & EmbeddedStringReader.ReadString(6889) & TimeStamp.ToString(EmbeddedStringReader.ReadString(6892)) & EmbeddedStringReader.ReadString(6913)
        Dim Line As String = TimeStamp.ToString(EmbeddedStringReader.ReadString(6922)) & EmbeddedStringReader.ReadString(6977) & Message

        ' The append below joins Folder and FileName by plain concatenation rather than
        ' Path.Combine, so Folder must already end with this suffix.
        If Not Folder.EndsWith(EmbeddedStringReader.ReadString(6984)) Then
            Folder = Folder & EmbeddedStringReader.ReadString(6984)
        End If

        If Not IO.Directory.Exists(Folder) Then
            IO.Directory.CreateDirectory(Folder)
        End If

        ' A Static local in a non-shared method exists once per ShippingManager instance, so this
        ' lock serializes appends only within one instance.
        Static LogLock As Object = New Object

        SyncLock LogLock
            IO.File.AppendAllText(Folder & FileName, Line & EmbeddedStringReader.ReadString(6987))
        End SyncLock
    End Sub

    ''' <summary>
    ''' WriteAllText replaces any existing file of the same name, so archiving the same Name twice
    ''' keeps only the latest Contents.
    ''' </summary>
    Private Sub ArchiveToFile(Name As String, Contents As String)
        Dim FileName As String = Name & EmbeddedStringReader.ReadString(18104)

        If Not IO.Directory.Exists(EmbeddedStringReader.ReadString(67164)) Then
            IO.Directory.CreateDirectory(EmbeddedStringReader.ReadString(67164))
        End If

        Static ArchiveLock As Object = New Object

        SyncLock ArchiveLock
            IO.File.WriteAllText(IO.Path.Combine(EmbeddedStringReader.ReadString(67164), FileName), Contents)
        End SyncLock
    End Sub

    <DebuggerDisplay("{EventType}, {Data}")>
    Public Class ShipEvent
        Public ReadOnly EventType As ShipEventTypes
        Public ReadOnly Data As Object

        Public Sub New(EventType As ShipEventTypes, Optional Data As Object = Nothing)
            Me.EventType = EventType
            Me.Data = Data
        End Sub

        ''' <summary>
        ''' When Data is Nothing only the event type name is returned, without a trailing comma.
        ''' </summary>
        Public Overrides Function ToString() As String
            If (Me.Data IsNot Nothing) Then
                Return String.Format("{0}, {1}", EventType, Data)
            End If

            Return Me.EventType.ToString
        End Function

    End Class

    Partial Private NotInheritable Class PackageTracker

        ''' <summary>
        ''' Holds packages not yet matched to a tag; MatchScannedTag removes each package it
        ''' matches.
        ''' </summary>
        Public AllPackages As List(Of DataTypes.PackageDetail)
        Public LastMatched As DataTypes.PackageDetail = Nothing

        ''' <summary>
        ''' Each stage holds package references; FindPackageByTag searches them in the order they
        ''' are declared here.
        ''' </summary>
        Public PendingQueue As New Queue(Of DataTypes.PackageDetail)
        Public PendingPackage As DataTypes.PackageDetail = Nothing
        Public GoodsIssuePackage As DataTypes.PackageDetail = Nothing
        Public StagedPackage As DataTypes.PackageDetail = Nothing
        Public ConfirmedQueue As New Queue(Of DataTypes.PackageDetail)
        Public CurrentPackage As DataTypes.PackageDetail = Nothing
        Public GoodsIssuedQueue As New Queue(Of DataTypes.PackageDetail)
        Public MatchedQueue As New Queue(Of DataTypes.PackageDetail)

        Private _isSealed As Boolean
        ''' <summary>
        ''' Set only by AddOrderPackages; _scannedCount is set by callers through ScannedCount.
        ''' </summary>
        Private _expectedCount As Integer = 0
        Private _scannedCount As Integer = 0

        Public Sub New(IsSealed As Boolean)
            Me._isSealed = IsSealed

            Me.AllPackages = New List(Of DataTypes.PackageDetail)
        End Sub

        Public ReadOnly Property IsSealed As Boolean
            Get
                Return _isSealed
            End Get
        End Property

        Public ReadOnly Property ExpectedCount As Integer
            Get
                Return _expectedCount
            End Get
        End Property

        Public Property ScannedCount As Integer
            Get
                Return _scannedCount
            End Get
            Set(value As Integer)
                _scannedCount = value
            End Set
        End Property

        ''' <summary>
        ''' LastMatched, CurrentPackage, GoodsIssuedQueue and MatchedQueue are not counted. For
        ''' example, 3 unscanned packages, 1 in PendingQueue and a PendingPackage give 5.
        ''' </summary>
        Public ReadOnly Property TotalCount As Integer
            Get
                Dim Count As Integer = 0

                Count += AllPackages.Count
                Count += PendingQueue.Count

                ' Each occupied single slot adds one; an empty slot adds nothing.
                If (Me.PendingPackage IsNot Nothing) Then Count += 1
                If (Me.GoodsIssuePackage IsNot Nothing) Then Count += 1
                If (Me.StagedPackage IsNot Nothing) Then Count += 1

                Count += ConfirmedQueue.Count

                Return Count
            End Get
        End Property

        Public ReadOnly Property IsIncomplete As Boolean
            Get
                ' The Integer results convert to Boolean, 0 to False and 1 to True; a sealed
                ' tracker never reports incomplete.
                If (_isSealed = True) Then
                    Return 0
                End If

                ' PendingQueue, CurrentPackage, GoodsIssuedQueue and MatchedQueue are not checked,
                ' so packages held only there leave the tracker complete.
                If (Me.AllPackages.Count = 0) AndAlso (Me.LastMatched Is Nothing) AndAlso (Me.PendingPackage Is Nothing) AndAlso (Me.GoodsIssuePackage Is Nothing) AndAlso (Me.StagedPackage Is Nothing) AndAlso (Me.ConfirmedQueue.Count = 0) Then
                    Return 0
                End If

                Return 1
            End Get
        End Property

        Public ReadOnly Property HasCartonMismatch As Boolean
            Get
                ' This is False only for an unsealed tracker whose first remaining package has a
                ' nonzero DeliveryCartonNum; an empty AllPackages gives True.
                If (_isSealed = True) Then
                    Return True
                End If

                If (Me.AllPackages.Count <> 0) Then
                    If (Me.AllPackages(0).DeliveryCartonNum <> 0) Then Return False
                End If

                Return True
            End Get
        End Property

        Public ReadOnly Property IsFullyScanned As Boolean
            Get
                ' And is not short-circuiting, so TotalCount is always computed. For example,
                ' expected 4, three in GoodsIssuedQueue, ScannedCount 1 and TotalCount 0 give
                ' True.
                Return (Me.GoodsIssuedQueue.Count + _scannedCount = _expectedCount) And (Me.TotalCount = 0)
            End Get
        End Property

        Public ReadOnly Property CanFinish As Boolean
            Get
                ' With ScannedCount at 0 this needs GoodsIssuedQueue alone to reach the expected
                ' count. For example, expected 4, four issued and nothing in the counted stages
                ' give True.
                If (Me.IsFullyScanned) Then
                    If (_scannedCount <= 0) Then
                        Return True
                    End If
                End If

                Return False
            End Get
        End Property

        Public Sub AddOrderPackages(OrdInfo As DataTypes.OrderDetail)
            For Each LnItem As DataTypes.LineItemDetail In OrdInfo.LineItems
                Me.AllPackages.AddRange(LnItem.Packages)
            Next

            ' The expected count becomes the whole list size, including packages left from earlier
            ' calls but not those already matched and removed.
            _expectedCount = Me.AllPackages.Count
        End Sub

        Public Function MatchScannedTag(SGTIN As NorthernApex.RFID.EPCglobal.SGTIN96) As Boolean
            Dim GTIN = SGTIN.GTINValue
            ' IIf gives an Object converted to Integer. An unsealed tracker tries only the package
            ' at index 0, and with an empty AllPackages that read throws
            ' ArgumentOutOfRangeException.
            Dim LastCarton As Integer = IIf(Me._isSealed = True, Me.AllPackages.Count, 1)

            For Index = 0 To LastCarton - 1
                Dim ThisPkg = Me.AllPackages(Index)

                ' Only packages without a tag are candidates, and the first one whose GTIN equals
                ' the scanned GTIN takes the tag.
                If (ThisPkg.SGTIN96Value Is Nothing) Then
                    If (GTIN.Equals(ThisPkg.GTINValue)) Then
                        ThisPkg.SGTIN96Value = SGTIN
                        Me.LastMatched = ThisPkg
                        Me.MatchedQueue.Enqueue(ThisPkg)
                        ' Return follows RemoveAt at once, so the shifted indexes and the stale
                        ' loop bound are never used.
                        Me.AllPackages.RemoveAt(Index)

                        Return True
                    End If
                End If
            Next

            Return False
        End Function

        Public Function FindPackageByTag(SGTIN As NorthernApex.RFID.EPCglobal.SGTIN96) As DataTypes.PackageDetail
            If (SGTIN Is Nothing) Then Return Nothing

            ' LastMatched is checked first. AllPackages and MatchedQueue are never searched, so a
            ' tag found only there yields Nothing.
            If (Me.LastMatched IsNot Nothing) AndAlso (SGTIN.Equals(Me.LastMatched.SGTIN96Value)) Then
                Return Me.LastMatched
            End If

            For Each Carton In Me.PendingQueue
                If (SGTIN.Equals(Carton.SGTIN96Value)) Then
                    Return Carton
                End If
            Next
            If (Me.PendingPackage IsNot Nothing) AndAlso (SGTIN.Equals(Me.PendingPackage.SGTIN96Value)) Then
                Return Me.PendingPackage
            End If
            If (Me.GoodsIssuePackage IsNot Nothing) AndAlso (SGTIN.Equals(Me.GoodsIssuePackage.SGTIN96Value)) Then
                Return Me.GoodsIssuePackage
            End If
            If (Me.StagedPackage IsNot Nothing) AndAlso (SGTIN.Equals(Me.StagedPackage.SGTIN96Value)) Then
                Return Me.StagedPackage
            End If
            For Each Carton In Me.ConfirmedQueue
                If (SGTIN.Equals(Carton.SGTIN96Value)) Then
                    Return Carton
                End If
            Next
            If (Me.CurrentPackage IsNot Nothing) AndAlso (SGTIN.Equals(Me.CurrentPackage.SGTIN96Value)) Then
                Return Me.CurrentPackage
            End If
            For Each Carton In Me.GoodsIssuedQueue
                If (SGTIN.Equals(Carton.SGTIN96Value)) Then
                    Return Carton
                End If
            Next

            Return Nothing
        End Function

        Public Function DescribeAllPackages() As String
            Dim Sb = New System.Text.StringBuilder

            ' Each stage goes to AppendPackageSection with a heading, in the same order as the
            ' FindPackageByTag search, led by the unscanned list.
            AppendPackageSection(Sb, "CartonsToScan", Me.AllPackages)
            AppendPackageSection(Sb, EmbeddedStringReader.ReadString(60729), Me.LastMatched)
            AppendPackageSection(Sb, "CartonsAlreadyScanned", Me.PendingQueue)
            AppendPackageSection(Sb, "CartonScannedFrom", Me.PendingPackage)
            AppendPackageSection(Sb, "CartonScannedTo", Me.GoodsIssuePackage)
            AppendPackageSection(Sb, EmbeddedStringReader.ReadString(67432), Me.StagedPackage)
            AppendPackageSection(Sb, EmbeddedStringReader.ReadString(67471), Me.ConfirmedQueue)
            AppendPackageSection(Sb, "CartonScannedNotInOrder", Me.CurrentPackage)
            AppendPackageSection(Sb, "CartonScannedOutOfSequence", Me.GoodsIssuedQueue)

            Return Sb.ToString
        End Function

        Public Function DescribeSelectedPackages() As String
            Dim Sb = New System.Text.StringBuilder

            ' Only the single-package slots are written; AllPackages and every queue are left out.
            AppendPackageSection(Sb, EmbeddedStringReader.ReadString(60729), Me.LastMatched)
            AppendPackageSection(Sb, "CartonScannedFrom", Me.PendingPackage)
            AppendPackageSection(Sb, "CartonScannedTo", Me.GoodsIssuePackage)
            AppendPackageSection(Sb, EmbeddedStringReader.ReadString(67432), Me.StagedPackage)
            AppendPackageSection(Sb, "CartonScannedNotInOrder", Me.CurrentPackage)

            Return Sb.ToString
        End Function
    End Class

End Class
