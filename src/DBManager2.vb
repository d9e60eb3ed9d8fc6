Imports RenleTro.Data
Imports System.Data.SqlClient

Public Class DBManager2
    Inherits SqlConnectionManager

#Region "Constructor/Instance"
    ''' <summary>
    ''' Guards every database call on this instance, so only one command and reader run at a time
    ''' through the shared connection manager.
    ''' </summary>
    Private LockObj As New Object
    ''' <summary>
    ''' The single instance built when the class is first used; GetInstance returns it, so every
    ''' caller shares one LockObj.
    ''' </summary>
    Private Shared DbInst As New DBManager2
    ''' <summary>
    ''' Protected, so outside code gets the instance through GetInstance rather than creating its
    ''' own.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
    End Sub

    Public Shared Function GetInstance() As DBManager2
        Return DbInst
    End Function
#End Region

    ''' <summary>
    ''' Doubles each single quote for use inside a quoted SQL literal, so O'Neil becomes O''Neil;
    ''' Nothing comes back as Nothing.
    ''' </summary>
    Private Shared Function EscapeSqlValue(ByVal Value As String) As String
        If Value Is Nothing Then
            Return Nothing
        End If
        Return Value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Fills DocNumList with the DocNum value of every row the batch query returns for BatchId, and
    ''' returns True only if at least one row came back.
    ''' </summary>
    Public Function LookupDeliveryBatch(ByVal BatchId As String, ByRef DocNumList As List(Of String)) As Boolean
        ' Set before the Try so the caller always gets a list, empty on failure or when no rows
        ' match.
        DocNumList = New List(Of String)

        'Build SQL to call
        Try

            Dim strSql As String = SqlText.Get(SqlTexts.LookUpBatch)
            ' The command is built, run and fully read inside the lock, and the reader is closed
            ' before the lock is released.
            SyncLock LockObj
                Dim cmd As SqlCommand = NewCommand(strSql, BatchId)
                cmd.CommandText = strSql
                Dim reader As SqlDataReader = cmd.ExecuteReader
                Try
                    Do While reader.Read
                        DocNumList.Add(CustomConvert.ToString(reader(SqlColumnNames.DocNum)))
                    Loop

                    ' Zero rows gives False with an empty list, the same result as a failure.
                    Return DocNumList.Count > 0

                Catch ex As Exception
                    ' The error is logged here and rethrown, then logged again by the outer
                    ' handler, which returns False instead of passing the exception on.
                    TraceLog.WriteError(String.Format("DBManager2.LookupBatch: {0}", ex))
                    Throw
                Finally
                    reader.Close()
                End Try
            End SyncLock

        Catch ex As Exception
            TraceLog.WriteError(String.Format("DBManager2.LookupBatch: {0}", ex))
        End Try
        ' Reached only when the query or reading fails.
        Return False
    End Function

    ''' <summary>
    ''' Reads only the first row matching customer, distribution channel, division and carrier;
    ''' later rows are ignored.
    ''' </summary>
    Public Function LookupThirdPartyBillingInfo(ByVal CustId As String, ByVal DistChannel As String, ByVal Division As String, ByVal CarrierCode As String, ByRef ThirdPartyBillingAcct As String, ByRef ThirdPartyBillingAddress As DataTypes.AddressInfo) As Boolean
        ' Outputs stay Nothing unless a row is found.
        ThirdPartyBillingAcct = Nothing
        ThirdPartyBillingAddress = Nothing
        'Build SQL to call
        Try
            Dim strSql As String = SqlText.Get(SqlTexts.LookupThirdPartyBillingInfo)
            SyncLock LockObj
                Dim cmd As SqlCommand = NewCommand(strSql, CustId, DistChannel, Division, CarrierCode)
                cmd.CommandText = strSql
                Dim reader As SqlDataReader = cmd.ExecuteReader
                Try
                    ' With no row, the reader is closed and the method falls through to return
                    ' False.
                    If reader.Read Then
                        ThirdPartyBillingAcct = CustomConvert.ToString(reader(SqlColumnNames.ThirdPartyBillingAcct))
                        ThirdPartyBillingAddress = New DataTypes.AddressInfo
                        ThirdPartyBillingAddress.Contact = CustomConvert.ToString(reader(SqlColumnNames.Contact))
                        ThirdPartyBillingAddress.Address1 = CustomConvert.ToString(reader(SqlColumnNames.Address1))
                        ThirdPartyBillingAddress.Address2 = CustomConvert.ToString(reader(SqlColumnNames.Address2))
                        ThirdPartyBillingAddress.Address3 = CustomConvert.ToString(reader(SqlColumnNames.Address3))
                        ThirdPartyBillingAddress.City = CustomConvert.ToString(reader(SqlColumnNames.City))
                        ThirdPartyBillingAddress.State = CustomConvert.ToString(reader(SqlColumnNames.State))
                        ThirdPartyBillingAddress.PostalCode = CustomConvert.ToString(reader(SqlColumnNames.PostalCode))
                        ThirdPartyBillingAddress.Country = CustomConvert.ToString(reader(SqlColumnNames.Country))
                        ThirdPartyBillingAddress.Company = CustomConvert.ToString(reader(SqlColumnNames.Company))
                        ThirdPartyBillingAddress.Phone = CustomConvert.ToString(reader(SqlColumnNames.Phone))
                        ThirdPartyBillingAddress.Email = CustomConvert.ToString(reader(SqlColumnNames.Email))
                        ThirdPartyBillingAddress.Fax = CustomConvert.ToString(reader(SqlColumnNames.Fax))
                        ThirdPartyBillingAddress.IsResidential = CustomConvert.ToBool(reader(SqlColumnNames.IsResidential))
                        ' The Finally block still closes the reader before the value is returned.
                        Return True
                    End If
                Catch ex As Exception
                    ' A read error is logged and not rethrown, so the method returns False;
                    ' ThirdPartyBillingAddress may already hold a partly filled object, so callers
                    ' should check the return value.
                    TraceLog.WriteError(String.Format("DBManager2.LookupThirdPartyBillingInfo: {0}", ex))
                Finally
                    reader.Close()
                End Try
            End SyncLock

        Catch ex As Exception
            TraceLog.WriteError(String.Format("DBManager2.LookupThirdPartyBillingInfo: {0}", ex))
        End Try
        Return False
    End Function

End Class
