Imports System.Data.SqlClient
Imports Holders

''' <summary>
''' DBManager is one shared data-access object over the inherited connection. Its methods mostly
''' take their SQL text, column names and parameter names from Locale.Lookup by key. They run
''' commands either directly on mSqlConnection under a lock or through the base ExecuteNonQuery and
''' ExecuteSingleItemQuery. Failures become log entries and default results instead of exceptions,
''' so callers must check for Nothing, empty strings, zero or False rather than catching errors.
''' </summary>
Public Class DBManager
    Inherits RenleTro.Data.SqlConnectionManager

    ' The base class's ExecuteNonQuery and ExecuteSingleItemQuery lock the manager itself, so the
    ' readers here take the same lock.
    Private mSqlConnectionLock As Object = Me
    ''' <summary>
    ''' Created once when the type is initialised. Together with the Protected constructor, this
    ''' makes GetInstance the normal way in, so callers share one object, one connection and one
    ''' lock.
    ''' </summary>
    Private Shared mInstance As New DBManager

    ''' <summary>
    ''' Protected so code outside the class and its subclasses cannot create a second instance
    ''' beside mInstance.
    ''' </summary>
    Protected Sub New()
        ''Place constructor code here
    End Sub

    ''' <summary>
    ''' Every call returns the same object held in mInstance.
    ''' </summary>
    Public Overloads Shared Function GetInstance() As DBManager
        Return mInstance
    End Function

#Region "Product Data Manipulation"
    Public Function GetProductList() As System.Collections.Generic.List(Of DataTypes.ProductInfo)
        Dim mReturnArray As New System.Collections.Generic.List(Of DataTypes.ProductInfo)
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing
        Dim mThisProduct As DataTypes.ProductInfo
        Try
            ' An open SqlDataReader keeps the shared connection busy until it is closed. Reading
            ' and the Close in the Finally block therefore both stay inside the lock, so no other
            ' method starts a command while a reader is still open.
            SyncLock (mSqlConnectionLock)
                ' mSqlConnection is the inherited connection shared by all methods, and the
                ' command is created only while the lock is held.
                mSqlCmd = mSqlConnection.CreateCommand
                mSqlCmd.CommandText = "sp_GetProductsList"
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    ' Reads every row in order. The caller is positioned on each row by Read
                    ' before ReadProductInfo maps it.
                    While (mSqlDr.Read)
                        mThisProduct = ReadProductInfo(mSqlDr)
                        ' Stops at the first row ReadProductInfo cannot convert, and the products
                        ' read before it are still returned. For example, with rows 1 and 2 valid
                        ' and row 3 holding a null description, the list has 2 items.
                        If (mThisProduct Is Nothing) Then
                            Exit While
                        End If
                        mReturnArray.Add(mThisProduct)
                    End While
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption2) & ex.Message)
                Finally
                    ' Runs on success and on failure, so the connection is never left with an open
                    ' reader when the lock is released.
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption2) & ex.Message)
        End Try
        ' Never Nothing. An empty list can mean no rows, a failed first row, or a logged error.
        Return mReturnArray
    End Function

    ''' <summary>
    ''' Returns "" rather than Nothing when no row matches or any step fails, so a caller cannot
    ''' tell a missing shipper from an error.
    ''' </summary>
    Public Function LookUpShipper(ByVal CustNum As String) As String
        Dim mReturnStr As String = ""
        Dim mSQLString As String
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing
        Try
            mSQLString = Locale.Lookup(LocalizedString.sql_LookupShipper)
            SyncLock (mSqlConnectionLock)
                ' NewCommand builds the command from the SQL text and the customer number passed
                ' as its argument.
                mSqlCmd = NewCommand(mSQLString, CustNum)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        ' Only the first row is used and the value is trimmed. A null column makes
                        ' CStr throw; that is logged and leaves "".
                        mReturnStr = CStr(mSqlDr(Locale.Lookup(LocalizedString.Dat_Shipper))).Trim
                    End If
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption3) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption3) & ex.Message)
        End Try
        Return mReturnStr
    End Function

    ''' <summary>
    ''' Returns Nothing in three cases: no matching row, a database error, or a row whose columns
    ''' ReadProductInfo could not convert.
    ''' </summary>
    Public Function LookupProduct(ByVal GTIN14 As String) As DataTypes.ProductInfo
        Dim mReturnProduct As DataTypes.ProductInfo = Nothing
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing
        Dim mSQLString As String
        Try
            mSQLString = Locale.Lookup(LocalizedString.sql_LookupProduct)
            SyncLock (mSqlConnectionLock)
                mSqlCmd = NewCommand(mSQLString, GTIN14)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        mReturnProduct = ReadProductInfo(mSqlDr)
                    End If
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption3) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption3) & ex.Message)
        End Try
        Return mReturnProduct
    End Function

    Public Function LookupProductionStatus(ByVal LineNum As Integer, ByVal GTIN14 As String) As DataTypes.ProductionStatusInfo
        Dim mMixedLine As Integer
        Dim mIsMixedLine2 As String
        Dim mScanEnd As Integer
        Dim mProductionStatusInfo As DataTypes.ProductionStatusInfo
        ' The product lookup runs first. An unknown or unreadable GTIN ends the method with
        ' Nothing before any history query runs, and this is the only path that returns Nothing.
        Dim mProduct As DataTypes.ProductInfo = LookupProduct(GTIN14)
        If (mProduct Is Nothing) Then
            Return Nothing
        End If
        mProductionStatusInfo = Nothing

        Dim mMixProdMaxCount As Integer
        Dim mMaxCount As Integer
        ' Both indicator keys use the same prefix and the line number formatted with
        ' LineNum_Format, differing only in suffix. The first feeds the max-count and scan-end
        ' queries; the second feeds the mixed-product count and mixed-line indicator queries.
        Dim mProductIndicator As String = Locale.Lookup(LocalizedString.ProdInd_Param) & LineNum.ToString(Locale.Lookup(LocalizedString.LineNum_Format)) & Locale.Lookup(LocalizedString.Param_Suffix_ProdInd)
        Dim mMixedProductIndicator As String = Locale.Lookup(LocalizedString.ProdInd_Param) & LineNum.ToString(Locale.Lookup(LocalizedString.LineNum_Format)) & Locale.Lookup(LocalizedString.Param_Suffix_StackQTY)
        ' One timestamp is stored in the result, while each query below takes its own
        ' Now.ToString. Query times can therefore differ slightly from this value and from each
        ' other.
        Dim mDateTime As DateTime = Now
        mMaxCount = 0
        mScanEnd = 0
        mMixProdMaxCount = 0
        mIsMixedLine2 = Nothing
        mMixedLine = 0

        Dim mCommand As SqlCommand
        Dim mExecuteSingleResult As Object
        Dim mExecuteSingleResultStr As String
        ' Each of the five queries has its own Try, so a failure is logged and leaves that field
        ' at the default set above while the remaining queries still run.
        Try
            mCommand = NewCommand(Locale.Lookup(LocalizedString.sql_GetMaxCountFromMixHist), GTIN14, mProductIndicator, Now.ToString)
            ' ExecuteSingleItemQuery is the base method that, per the class comment, locks the
            ' manager itself, so no SyncLock is taken here.
            mExecuteSingleResult = ExecuteSingleItemQuery(mCommand)
            If Not (mExecuteSingleResult Is Nothing) Then
                ' A value CStr cannot convert throws here, outside the inner Try. The outer
                ' handler logs it and mMaxCount stays 0.
                mExecuteSingleResultStr = CStr(mExecuteSingleResult)
                Try
                    ' Only the last four characters are taken as the number, so "A-0042" gives
                    ' "0042" and then 42. A result shorter than four characters or with a
                    ' non-numeric tail throws, and the empty Catch leaves 0 without logging.
                    mMaxCount = CInt(mExecuteSingleResultStr.Substring(mExecuteSingleResultStr.Length - 4, 4))
                Catch ex As Exception
                End Try
            Else
                mMaxCount = 0
            End If
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption21) & ex.Message)
        End Try
        Try
            mCommand = NewCommand(Locale.Lookup(LocalizedString.sql_GetScanEndFromMixHist), GTIN14, mProductIndicator, Now.ToString)
            mExecuteSingleResult = ExecuteSingleItemQuery(mCommand)
            If Not (mExecuteSingleResult Is Nothing) Then
                mExecuteSingleResultStr = CStr(mExecuteSingleResult)
                Try
                    ' Same last-four rule as the max count, so "X9999" gives 9999. A short or
                    ' non-numeric value silently leaves 0.
                    mScanEnd = CInt(mExecuteSingleResultStr.Substring(mExecuteSingleResultStr.Length - 4, 4))
                Catch ex As Exception
                End Try
            Else
                mScanEnd = 0
            End If
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption21) & ex.Message)
        End Try
        Try
            mCommand = NewCommand(Locale.Lookup(LocalizedString.sql_GetMixProdMaxCountFromMixHist), GTIN14, mMixedProductIndicator, Now.ToString)
            mExecuteSingleResult = ExecuteSingleItemQuery(mCommand)
            If Not (mExecuteSingleResult Is Nothing) Then
                Try
                    ' Converted as a whole rather than by the last-four rule. A conversion failure
                    ' is swallowed and leaves 0.
                    mMixProdMaxCount = CInt(mExecuteSingleResult)
                Catch ex As Exception
                End Try
            Else
                mMixProdMaxCount = 0
            End If
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption21) & ex.Message)
        End Try
        Try
            mCommand = NewCommand(Locale.Lookup(LocalizedString.sql_GetMixedLineIndicator), GTIN14, mMixedProductIndicator)
            mExecuteSingleResult = ExecuteSingleItemQuery(mCommand)
            If Not (mExecuteSingleResult Is Nothing) Then
                ' Kept as a string because it is the argument of the next query, so this query
                ' must run before sql_GetMixedLine.
                mIsMixedLine2 = CStr(mExecuteSingleResult)
            Else
                mIsMixedLine2 = Nothing
            End If
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption21) & ex.Message)
        End Try
        Try
            ' When the indicator query failed or returned nothing, Nothing is passed as the
            ' argument here.
            mCommand = NewCommand(Locale.Lookup(LocalizedString.sql_GetMixedLine), GTIN14, mIsMixedLine2)
            mExecuteSingleResult = ExecuteSingleItemQuery(mCommand)
            If Not (mExecuteSingleResult Is Nothing) Then
                Try
                    mMixedLine = CInt(mExecuteSingleResult)
                Catch ex As Exception
                End Try
            Else
                mMixedLine = 0
            End If
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption21) & ex.Message)
        End Try
        ' Built even when every history query failed, so a non-Nothing result does not prove the
        ' counts came from the database.
        mProductionStatusInfo = New DataTypes.ProductionStatusInfo(LineNum, mProduct, mDateTime, mMaxCount, mScanEnd, _
                                mMixProdMaxCount, mIsMixedLine2, mMixedLine)

        Return mProductionStatusInfo
    End Function

    ''' <summary>
    ''' Returns the last shipped package number for the line, or 0 when there is no row, the column
    ''' cannot be converted, or the query fails. Inner handlers log with Error_Caption10 and the
    ''' outer one with Error_Caption9, so the log shows which stage failed.
    ''' </summary>
    Public Function LookupShippingStatus(ByVal LineNum As Integer) As Integer
        Dim mCount As Integer = 0
        Dim mSQLString As String
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing

        Try
            mSQLString = Locale.Lookup(LocalizedString.sql_LookupShippingStatus)
            SyncLock (mSqlConnectionLock)
                ' The line number is passed as an Integer, not as text.
                mSqlCmd = NewCommand(mSQLString, LineNum)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        Try
                            mCount = CInt(mSqlDr(Locale.Lookup(LocalizedString.Last_Shipped_Pkg_Num)))
                        Catch ex As Exception
                            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption10) & ex.Message)
                        End Try
                    End If
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption10) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption9) & ex.Message)
        End Try
        Return mCount
    End Function

    ''' <summary>
    ''' Update-then-insert: the update counts as done only when exactly one row changed. Zero rows,
    ''' more than one row, or an exception all lead to the insert attempt.
    ''' </summary>
    Public Sub UpdateShippingStatus(ByVal LineNum As Integer, ByVal Count As Integer)
        Dim mRowsAffected As Boolean = False
        Dim mSqlUpdateCmd As SqlCommand
        Dim mSqlCmd As SqlCommand
        Try
            ' The time is passed as DateTime.Now.ToString, so its text follows the current
            ' culture.
            mSqlUpdateCmd = NewCommand(Locale.Lookup(LocalizedString.SetLastShippedPkgNum), LineNum, Count, DateTime.Now.ToString)
            ' ExecuteNonQuery is the base method that locks the manager itself, so the update and
            ' the insert are two separately locked calls.
            mRowsAffected = (ExecuteNonQuery(mSqlUpdateCmd) = 1)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption11) & ex.Message)
        End Try
        If Not (mRowsAffected) Then
            Try
                mSqlCmd = NewCommand(Locale.Lookup(LocalizedString.InsertLastShippedPkgNum), LineNum, Count, DateTime.Now.ToString)
                ExecuteNonQuery(mSqlCmd)
            Catch ex As Exception
                AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption11) & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Failures are logged and not rethrown, so a missing log row is visible only in the
    ''' application log.
    ''' </summary>
    Public Sub LogTagActivity(ByVal SGTIN96Value As RenleTro.RFID.EPCglobal.SGTIN96, ByVal SensorId As String, ByVal ReaderId As String, ByVal ObsId As String)
        Dim mSqlCmd As SqlCommand
        Dim mStatusString As String
        Try
            ' When ObsId is Nothing, the localized not-sent string is stored as the status; any
            ' other value is stored as given.
            If Not (ObsId Is Nothing) Then
                mStatusString = ObsId
            Else
                mStatusString = Locale.Lookup(LocalizedString.LogTagActivityStatusStringNotSent)
            End If

            ' Stores both the tag's encoding string and its GTIN value, plus sensor, reader,
            ' status and the current time as culture-formatted text.
            mSqlCmd = NewCommand(Locale.Lookup(LocalizedString.LogTagActivitySQLCmd), _
                                       SGTIN96Value.GetEncodingString, SGTIN96Value.GTINValue.ToString, SensorId, ReaderId, mStatusString, DateTime.Now.ToString)
            ExecuteNonQuery(mSqlCmd)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption12) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same update-then-insert rule as UpdateShippingStatus, keyed by the tag encoding string. The
    ''' update passes only reader and time, while the insert also passes the GTIN.
    ''' </summary>
    Public Sub UpdateTagStatus(ByVal SGTIN96Value As RenleTro.RFID.EPCglobal.SGTIN96, ByVal ReaderId As String)
        Dim mRowsAffected As Boolean = False
        Dim mSqlUpdateCmd As SqlCommand
        Dim mSqlCmd As SqlCommand
        Try
            mSqlUpdateCmd = NewCommand(Locale.Lookup(LocalizedString.UpdateTagStatusSQLCmd), _
                                          SGTIN96Value.GetEncodingString, ReaderId, DateTime.Now.ToString)
            mRowsAffected = (ExecuteNonQuery(mSqlUpdateCmd) = 1)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption13) & ex.Message)
        End Try
        If Not (mRowsAffected) Then
            Try
                mSqlCmd = NewCommand(Locale.Lookup(LocalizedString.InsertTagStatusSQLCmd), _
                                           SGTIN96Value.GetEncodingString, SGTIN96Value.GTINValue.ToString, ReaderId, DateTime.Now.ToString)
                ExecuteNonQuery(mSqlCmd)
            Catch ex As Exception
                AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption13) & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Overload that also records the pallet id, with the same exactly-one-row rule deciding
    ''' whether to insert.
    ''' </summary>
    Public Sub UpdateTagStatus(ByVal SGTIN96Value As RenleTro.RFID.EPCglobal.SGTIN96, ByVal ReaderId As String, ByVal PalletId As String)
        Dim mRowsAffected As Boolean = False
        Dim mSqlUpdateCmd As SqlCommand
        Dim mSqlCmd As SqlCommand
        Try
            mSqlUpdateCmd = NewCommand(Locale.Lookup(LocalizedString.UpdateTagStatusSQLCmdWithPallet), _
                                          SGTIN96Value.GetEncodingString, ReaderId, PalletId, DateTime.Now.ToString)
            mRowsAffected = (ExecuteNonQuery(mSqlUpdateCmd) = 1)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption13) & ex.Message)
        End Try
        If Not (mRowsAffected) Then
            Try
                mSqlCmd = NewCommand(Locale.Lookup(LocalizedString.InsertTagStatusSQLCmdWithPallet), _
                                           SGTIN96Value.GetEncodingString, SGTIN96Value.GTINValue.ToString, ReaderId, PalletId, DateTime.Now.ToString)
                ExecuteNonQuery(mSqlCmd)
            Catch ex As Exception
                AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption13) & ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' A plain update with no insert fallback. The affected-row count is ignored, so an unmatched
    ''' pallet id changes nothing and reports nothing.
    ''' </summary>
    Public Sub UpdatePalletTagId(ByVal PalletId As String, ByVal PalletSGTIN96Value As RenleTro.RFID.EPCglobal.SGTIN96)
        Try
            Dim mSqlCmd As SqlCommand = NewCommand(Locale.Lookup(LocalizedString.UpdatePalletTagIdSQLCmd), _
                                       PalletId, PalletSGTIN96Value.GetEncodingString)
            ExecuteNonQuery(mSqlCmd)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption13) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row matches, the query fails, or the reader or timestamp column
    ''' cannot be converted. The caller's SGTIN96 object is stored in the result rather than rebuilt
    ''' from the row.
    ''' </summary>
    Public Function LookupTagStatus(ByVal SGTIN96Value As RenleTro.RFID.EPCglobal.SGTIN96) As DataTypes.TagStatusInfo
        Dim mReturnedObject As DataTypes.TagStatusInfo = Nothing
        Dim mSQLString As String
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing

        Try
            mSQLString = Locale.Lookup(LocalizedString.LookupTagStatusSQLCmd)
            SyncLock (mSqlConnectionLock)
                mSqlCmd = NewCommand(mSQLString, SGTIN96Value.GetEncodingString)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        Try
                            mReturnedObject = New DataTypes.TagStatusInfo
                            mReturnedObject.SGTIN96Value = SGTIN96Value
                            mReturnedObject.ReaderId = CStr(mSqlDr(Locale.Lookup(LocalizedString.Dat_TAG_Reader))).Trim
                            ' The timestamp column is read as text and parsed by CDate with the
                            ' current culture, so the stored text must be a format that culture
                            ' accepts.
                            mReturnedObject.TimeStamp = CDate(CStr(mSqlDr(Locale.Lookup(LocalizedString.Dat_TAG_Timestamp))))
                        Catch ex As Exception
                            ' Reset so that a half-filled object is never returned.
                            mReturnedObject = Nothing
                            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption17) & ex.Message)
                        End Try
                    End If
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption17) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption17) & ex.Message)
        End Try

        Return mReturnedObject
    End Function

    ''' <summary>
    ''' The stored status is always the localized not-sent string; only the post's own fields vary
    ''' between rows.
    ''' </summary>
    Public Sub LogSAPPost(ByVal PostInfo As SAPAIIControl.SAPPostInfo)
        Dim mStatusString As String = Locale.Lookup(LocalizedString.LogTagActivityStatusStringNotSent)
        Dim mSqlCmd As SqlCommand
        Try
            mSqlCmd = NewCommand(Locale.Lookup(LocalizedString.LogSAPPostSQLCmd), _
                                       PostInfo.SensorId, PostInfo.ReaderId, PostInfo.ObsId, PostInfo.TimeStamp, mStatusString, PostInfo.StatusCode)

            ExecuteNonQuery(mSqlCmd)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption40) & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Update-then-insert keyed by the reply's fields. Both commands pass the same seven arguments
    ''' in the same order, so the two SQL texts must agree on parameter order.
    ''' </summary>
    Public Sub LogSAPReply(ByVal ReplyInfo As SAPAIIControl.SAPReplyInfo)
        Dim mStatusString As String
        Dim mRowsAffected As Boolean = False
        mStatusString = Locale.Lookup(LocalizedString.LogTagActivityStatusStringNotSent)
        Dim mSqlUpdateCmd As SqlCommand
        Dim mSqlCmd As SqlCommand
        Try
            mSqlUpdateCmd = NewCommand(Locale.Lookup(LocalizedString.LogSAPReplyUpdateSQLCmd), _
                                       ReplyInfo.SensorId, ReplyInfo.ReaderId, ReplyInfo.Id, ReplyInfo.TimeStamp, mStatusString, ReplyInfo.MessageNum, ReplyInfo.ExtCmd)
            ' Only exactly one changed row counts as updated; anything else, or an exception,
            ' falls through to the insert.
            mRowsAffected = (ExecuteNonQuery(mSqlUpdateCmd) = 1)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption41) & ex.Message)
        End Try
        If Not (mRowsAffected) Then
            Try
                mSqlCmd = NewCommand(Locale.Lookup(LocalizedString.LogSAPReplySQLCmd), _
                                           ReplyInfo.SensorId, ReplyInfo.ReaderId, ReplyInfo.Id, ReplyInfo.TimeStamp, mStatusString, ReplyInfo.MessageNum, ReplyInfo.ExtCmd)
                ExecuteNonQuery(mSqlCmd)
            Catch ex As Exception
                AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption41) & ex.Message)
            End Try
        End If
    End Sub

#End Region

#Region "BUPartner Data Manipulation"
    ''' <summary>
    ''' True means the stored procedure command was built and run, even if its value could not be
    ''' read, in which case DeclaredValue is 0. False means creating the command or adding its
    ''' parameters threw.
    ''' </summary>
    Public Function LookupDeclaredValue(ByVal BUPartner As String, ByVal ProductID As String, ByRef DeclaredValue As Integer) As Boolean
        DeclaredValue = 0
        Try
            SyncLock (mSqlConnectionLock)
                Using mSqlCmd As SqlCommand = mSqlConnection.CreateCommand
                    mSqlCmd.CommandText = Locale.Lookup(LocalizedString.sp_LookupDeclaredValue)
                    ' Set explicitly because the command text is a procedure name resolved from
                    ' Locale, with parameters bound by name.
                    mSqlCmd.CommandType = CommandType.StoredProcedure
                    Dim mBUPartnerParam As SqlParameter = mSqlCmd.Parameters.AddWithValue(Locale.Lookup(LocalizedString.BUPartner_Param), BUPartner)
                    Dim mProductIDParam As SqlParameter = mSqlCmd.Parameters.AddWithValue(Locale.Lookup(LocalizedString.ProductID_Param), ProductID)
                    Try
                        ' Convert.ToInt32 turns Nothing, returned when there are no rows, into 0.
                        ' A DBNull or non-numeric result throws and is caught below, which also
                        ' gives 0.
                        DeclaredValue = Convert.ToInt32(mSqlCmd.ExecuteScalar)
                    Catch ex As Exception
                        AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption29), ex.Message)
                        DeclaredValue = 0
                    End Try
                    ' Leaving through Return disposes the command through Using and releases the
                    ' lock.
                    Return True
                End Using
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption29), ex.Message)
        End Try
        Return False
    End Function

#End Region

#Region "Shipping Label Template Data Manipulation"
    ''' <summary>
    ''' Lists templates until the first row whose partner cannot be read; earlier rows are still
    ''' returned. The list is never Nothing.
    ''' </summary>
    Public Function GetShippingLabelTemplatesList() As System.Collections.Generic.List(Of DataTypes.ShippingLabelTemplateInfo)
        Dim mReturnArray As New System.Collections.Generic.List(Of DataTypes.ShippingLabelTemplateInfo)
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing
        Dim mSLTInfo As DataTypes.ShippingLabelTemplateInfo
        Try
            SyncLock (mSqlConnectionLock)
                mSqlCmd = mSqlConnection.CreateCommand
                mSqlCmd.CommandText = Locale.Lookup(LocalizedString.sp_GetShippingLabelTemplateList)
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    While (mSqlDr.Read)
                        mSLTInfo = New DataTypes.ShippingLabelTemplateInfo
                        Try
                            mSLTInfo.BUPartner = CStr(mSqlDr(Locale.Lookup(LocalizedString.Dat_BUPartner))).Trim
                            ' Description is optional, so a null leaves the property at its
                            ' default. A null partner, by contrast, throws and ends the loop.
                            If Not (mSqlDr(Locale.Lookup(LocalizedString.Dat_Description)) Is DBNull.Value) Then
                                mSLTInfo.Description = CStr(mSqlDr(Locale.Lookup(LocalizedString.Dat_Description))).Trim
                            End If
                        Catch ex As Exception
                            ' Nothing here is the signal that stops the loop, and this row is not
                            ' added.
                            mSLTInfo = Nothing
                            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption26) & ex.Message)
                        End Try
                        If (mSLTInfo Is Nothing) Then
                            Exit While
                        Else
                            mReturnArray.Add(mSLTInfo)
                        End If
                    End While
                Catch ex As Exception
                    ' Error_Caption26 marks a bad row, while Error_Caption27 marks a failure of
                    ' the read as a whole.
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption27) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption27) & ex.Message)
        End Try
        Return mReturnArray
    End Function

    ''' <summary>
    ''' True when at least one row was inserted. False on zero rows or any error; errors are logged
    ''' with Error_Caption28, which UpdateShippingLabelTemplate also uses.
    ''' </summary>
    Public Function AddShippingLabelTemplate(ByVal SLTInfo As DataTypes.ShippingLabelTemplateInfo) As Boolean
        Try
            Dim mSqlCommand As SqlCommand = NewCommand(Locale.Lookup(LocalizedString.sql_AddSLT), _
                                        SLTInfo.BUPartner, _
                                        SLTInfo.Description, _
                                        SLTInfo.LabelTemplate)
            Return (ExecuteNonQuery(mSqlCommand) > 0)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption28) & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the trimmed template from the first matching row, or Nothing on no match or error.
    ''' It reads the same column as LookupShippingLabelTemplate but through different SQL text.
    ''' </summary>
    Public Function LookupPackingLabelTemplate(ByVal BUPartner As String) As String
        Dim mReturnStr As String = Nothing
        Dim mSQLString As String
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing
        Try
            mSQLString = Locale.Lookup(LocalizedString.sql_LookupPackingLabelTemplate)
            SyncLock (mSqlConnectionLock)
                mSqlCmd = NewCommand(mSQLString, BUPartner)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        mReturnStr = CStr(mSqlDr(Locale.Lookup(LocalizedString.Dat_LabelTemplate))).Trim
                    End If
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption30) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption30) & ex.Message)
        End Try
        Return mReturnStr
    End Function
    ''' <summary>
    ''' Delegates to LookupShippingLabelTemplate with a fixed partner key from Locale, so it shares
    ''' that method's Nothing-on-miss rule.
    ''' </summary>
    Public Function LookupWalmartS2SLabelTemplate() As String
        Return LookupShippingLabelTemplate(Locale.Lookup(LocalizedString.Walmart_S2SBUPartner))
    End Function

    ''' <summary>
    ''' Returns the trimmed template from the first matching row, or Nothing when there is none or
    ''' any step fails.
    ''' </summary>
    Public Function LookupShippingLabelTemplate(ByVal BUPartner As String) As String
        Dim mReturnStr As String = Nothing
        Dim mSQLString As String
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing
        Try
            mSQLString = Locale.Lookup(LocalizedString.sql_LookupShippingLabelTemplate)
            SyncLock (mSqlConnectionLock)
                mSqlCmd = NewCommand(mSQLString, BUPartner)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        mReturnStr = CStr(mSqlDr(Locale.Lookup(LocalizedString.Dat_LabelTemplate))).Trim
                    End If
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption42) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption42) & ex.Message)
        End Try
        Return mReturnStr
    End Function

    ''' <summary>
    ''' True when at least one row changed. An unknown partner gives False with no log entry, since
    ''' only exceptions are logged.
    ''' </summary>
    Public Function UpdateShippingLabelTemplate(ByVal SLTInfo As DataTypes.ShippingLabelTemplateInfo) As Boolean
        Try
            Dim mSqlCommand As SqlCommand = NewCommand(Locale.Lookup(LocalizedString.sql_UpdateSLT), _
                                        SLTInfo.BUPartner, _
                                        SLTInfo.Description, _
                                        SLTInfo.LabelTemplate)
            Return (ExecuteNonQuery(mSqlCommand) > 0)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption28) & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' False for a partner with no matching row or on error; only the error case writes a log
    ''' entry.
    ''' </summary>
    Public Function DeleteShippingLabelTemplate(ByVal BUPartner As String) As Boolean
        Try
            Dim mSqlCommand As SqlCommand = NewCommand(Locale.Lookup(LocalizedString.sql_DeleteSLT), BUPartner)
            Return (ExecuteNonQuery(mSqlCommand) > 0)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption43) & ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Shipping Status Data Manipulation"
    ''' <summary>
    ''' Three outcomes: True with the flag read, False with the flag False when no row matches, or
    ''' False after a logged error.
    ''' </summary>
    Public Function LookupBUPartnerForceLoadInOrder(ByVal BUPartner As String, ByRef ForceLoadInOrder As Boolean) As Boolean
        ForceLoadInOrder = False
        Dim mSQLString As String
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing

        Try
            mSQLString = Locale.Lookup(LocalizedString.sql_LookupBupartnerForceLoadInOrder)
            SyncLock (mSqlConnectionLock)
                mSqlCmd = NewCommand(mSQLString, BUPartner)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        ' If CBool fails, the Catch logs it and control reaches the final Return
                        ' False with the flag still False.
                        ForceLoadInOrder = CBool(mSqlDr(Locale.Lookup(LocalizedString.Dat_ForceLoadInOrder)))
                        ' Returning inside the Try still runs the Finally, so the reader closes
                        ' before the lock is released.
                        Return True
                    End If
                    Return False
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption14), ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption14), ex.Message)
        End Try
        Return False
    End Function

#End Region

#Region "Carrier Data Manipulation"
    ''' <summary>
    ''' Print speed and darkness defaults are set first so callers get usable values even when no
    ''' row matches, while SCS and DocumentFormatSymbol start as Nothing. UCC128Flag is not reset,
    ''' so on a miss it keeps whatever the caller passed in.
    ''' </summary>
    Public Function LookupCarrierInformation(ByVal VendorNumber As String, ByRef SCS As String, ByRef DocumentFormatSymbol As String, ByRef UCC128Flag As Boolean, ByRef PrtSpeed As String, ByRef PrtDarkness As String) As Boolean
        SCS = Nothing
        DocumentFormatSymbol = Nothing
        PrtSpeed = Locale.Lookup(LocalizedString.Default_PrintSpeed)
        PrtDarkness = Locale.Lookup(LocalizedString.Default_PrintDarkness)
        Dim mSQLString As String
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing
        Try
            mSQLString = Locale.Lookup(LocalizedString.sql_LookupCarrierInfo)
            SyncLock (mSqlConnectionLock)
                mSqlCmd = NewCommand(mSQLString, VendorNumber)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        ' Outputs are assigned one at a time. If a later column fails to convert,
                        ' the earlier ByRef values keep what was read while the method returns
                        ' False.
                        SCS = CStr(mSqlDr(Locale.Lookup(LocalizedString.GridVal_LabelFormatSymbol))).Trim
                        DocumentFormatSymbol = CStr(mSqlDr(Locale.Lookup(LocalizedString.Dat_LabelDocumentSymbol))).Trim
                        UCC128Flag = CBool(mSqlDr(Locale.Lookup(LocalizedString.Dat_LabelFormatUCC128Enabled)))
                        PrtSpeed = CStr(mSqlDr(Locale.Lookup(LocalizedString.LabelPrtSpd))).Trim
                        PrtDarkness = CStr(mSqlDr(Locale.Lookup(LocalizedString.LabelPrtDark))).Trim
                        ' True only after all five outputs were read from the first matching row.
                        Return True
                    End If
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption16) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption16) & ex.Message)
        End Try
        Return False
    End Function
#End Region

#Region "Country Data Manipulation"
    ''' <summary>
    ''' Returns the trimmed symbol from the first matching row, or Nothing when there is no match or
    ''' any step fails.
    ''' </summary>
    Public Function LookupCountrySymbol(ByVal CountryAbbr As String) As String
        Dim mReturnStr As String = Nothing
        Dim mSQLString As String
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing
        Try
            mSQLString = Locale.Lookup(LocalizedString.sql_LookupCountrySymbol)
            SyncLock (mSqlConnectionLock)
                mSqlCmd = NewCommand(mSQLString, CountryAbbr)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        mReturnStr = CStr(mSqlDr(Locale.Lookup(LocalizedString.Dat_Symbol))).Trim
                    End If
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption31) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption31) & ex.Message)
        End Try
        Return mReturnStr
    End Function
#End Region

#Region "Sales Division Data Manipulation"
    ''' <summary>
    ''' Returns the trimmed division from the first matching row, or Nothing on no match or error.
    ''' </summary>
    Public Function LookupSalesDivision(ByVal Code As String) As String
        Dim mReturnStr As String = Nothing
        Dim mSQLString As String
        Dim mSqlCmd As SqlCommand = Nothing
        Dim mSqlDr As SqlDataReader = Nothing
        Try
            mSQLString = Locale.Lookup(LocalizedString.sql_LookupSalesDivision)
            SyncLock (mSqlConnectionLock)
                mSqlCmd = NewCommand(mSQLString, Code)
                mSqlCmd.CommandText = mSQLString
                mSqlDr = mSqlCmd.ExecuteReader
                Try
                    If (mSqlDr.Read) Then
                        mReturnStr = CStr(mSqlDr(Locale.Lookup(LocalizedString.SalesDiv))).Trim
                    End If
                Catch ex As Exception
                    AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption34) & ex.Message)
                Finally
                    mSqlDr.Close()
                End Try
            End SyncLock
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption34) & ex.Message)
        End Try
        Return mReturnStr
    End Function
#End Region

    ''' <summary>
    ''' The timestamp is converted to text with the current culture before being passed. The package
    ''' number goes in as an Integer, and errors are only logged.
    ''' </summary>
    Public Sub LogShippingResults(ByVal Timestamp As DateTime, _
                                  ByVal DocNum As String, _
                                  ByVal BUPartner As String, _
                                  ByVal PkgNum As Integer, _
                                  ByVal MSN As String, ByVal TrackingNum As String)
        Dim mSqlCmd As SqlCommand
        Try
            mSqlCmd = NewCommand(Locale.Lookup(LocalizedString.LogShippingResults), _
                            Timestamp.ToString, _
                            DocNum, BUPartner, PkgNum, MSN, TrackingNum)
            ExecuteNonQuery(mSqlCmd)
        Catch ex As Exception
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.SQL_Error_Caption3) & ex.Message)
        End Try
    End Sub

#Region "Private Functions"
    ''' <summary>
    ''' Maps the reader's current row, so the caller must already have called Read. The mapping is
    ''' all or nothing: a null or unconvertible value in any of the eight columns logs and returns
    ''' Nothing. GetProductList treats that as the end of the list, and LookupProduct treats it as
    ''' not found.
    ''' </summary>
    Private Function ReadProductInfo(ByVal ArgSQLDR As SqlDataReader) As DataTypes.ProductInfo
        Dim mProduct As New DataTypes.ProductInfo
        Try
            mProduct.GTIN14 = CStr(ArgSQLDR(Locale.Lookup(LocalizedString.Dat_GTIN14))).Trim
            mProduct.ProductId = CStr(ArgSQLDR(Locale.Lookup(LocalizedString.Dat_ProductId))).Trim
            mProduct.Description = CStr(ArgSQLDR(Locale.Lookup(LocalizedString.Dat_Description))).Trim
            mProduct.InvertLabel = CBool(ArgSQLDR(Locale.Lookup(LocalizedString.Dat_InvertLabel)))
            mProduct.MaxPerPallet = CInt(ArgSQLDR(Locale.Lookup(LocalizedString.Dat_MaxPerPallet)))
            mProduct.RFIDEnabled = CBool(ArgSQLDR(Locale.Lookup(LocalizedString.Dat_RFIDEnabled)))
            mProduct.IsAKit = CBool(ArgSQLDR(Locale.Lookup(LocalizedString.Dat_IsAKit)))
            mProduct.CasePackQty = CInt(ArgSQLDR(Locale.Lookup(LocalizedString.Dat_CasePackQty)))
        Catch ex As Exception
            mProduct = Nothing
            AppStartup.WriteLogEntry(Locale.Lookup(LocalizedString.Error_Caption26) & ex.Message)
        End Try
        Return mProduct
    End Function
#End Region
End Class
