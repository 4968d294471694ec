' Gathers deposit-side helpers: a date check, two currency formatters, and stored-procedure
' wrappers over a DataAccess object. Each wrapper creates a new SqlConnection in the shared
' objconn field, opens it through DataAccess with a configured connection string, runs the
' procedure, then closes the connection and clears objconn in Finally. Overlapping calls on one
' instance would share that field. The constructor sets the DB type on objda from the PROPDBTYPE
' setting before any wrapper can run. The InDB variants use MBRInbound, which is loaded from the
' same ConString key as MBRController.
Imports System.Configuration
Imports System.Data.SqlClient
Imports WELNONO.DAL_Deposits
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common

Namespace DAL_Deposits
Public Class DAL_DataLayer

    ''' <summary>
    ''' Replaced on every wrapper call and set to Nothing afterwards, so it holds a live connection
    ''' only while a call is running.
    ''' </summary>
    Private objconn As New SqlConnection
    Private objda As New DataAccess
    ''' <summary>
    ''' Holds the last result of the Collection and no-parameter wrappers. Their Finally blocks
    ''' dispose it after the Return value has been taken, and the SqlParameter overload disposes
    ''' whatever an earlier call left here.
    ''' </summary>
    Private dsFetchValue As New DataSet

    ''' <summary>
    ''' Both strings come from the same ConString key, so with these settings the InDB wrappers
    ''' reach the same database as the others.
    ''' </summary>
    Private MBRController As String = ConfigurationSettings.AppSettings("ConString")
    Private MBRInbound As String = ConfigurationSettings.AppSettings("ConString")

#Region "Constructor to initialize the DB Type"

    ''' <summary>
    ''' Reads PROPDBTYPE into objda before any wrapper can use it. A failure is re-raised with its
    ''' error number, so the constructor throws instead of returning an instance.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Try
            'Initialize the DB Type
            objda.propDBType = ConfigurationSettings.AppSettings("PROPDBTYPE")
        Catch
            Err.Raise(Err.Number)
            Throw
        Finally

        End Try

    End Sub

#End Region

#Region "Function for Date Validation"
    ''' <summary>
    ''' Returns True when the text parses as a date under en-GB rules, which read numeric dates day
    ''' first. Null, empty or unparsable text makes DateTime.Parse throw, and the catch turns that
    ''' into False.
    ''' </summary>
    Public Function FnDateVal(ByVal strDate As String) As Boolean

        '*****************************************************************
        '*    FUNCTION NAME     :   FnDateVal
        '*    DATE CREATED      :   18th December 2003
        '*    DESCRIPTION       :   Function to Validate Date
        '*****************************************************************

        Try
            Dim cultInf As New Globalization.CultureInfo("en-GB", True)
            Dim dt As DateTime = DateTime.Parse(strDate, cultInf)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "Function for Formatting the Currency"

    ''' <summary>
    ''' Rounds the amount to two decimals and returns it with Indian-style grouping (three digits,
    ''' then pairs) and a two-place fraction. Trace for "1234567.5": the fraction ".5" is padded to
    ''' ".50". The whole part "1234567" is walked from its last digit, with a comma before the
    ''' fourth digit from the right and before every second digit after that, giving "765,43,21".
    ''' That is reversed to "12,34,567", yielding "12,34,567.50".
    ''' </summary>
    Public Function FnFormatCurr(ByVal curr As String) As String

        '*****************************************************************
        '*    FUNCTION NAME     :   FnFormatCurr
        '*    DATE CREATED      :   11th January 2003
        '*    DESCRIPTION       :   Function for Formatting the Currency
        '* ArgsIn              : curr ( Currency Amount )
        '*  ArgsOut             : Function Name  (  String )
        '*****************************************************************

        Dim chrDcml As Char, intDgtGrpng As Integer
        ' chrDcml is fixed to "Y", so the formatting branch below always runs; an intDgtGrpng of 1
        ' leaves dblRem unchanged wherever it is divided.
        chrDcml = "Y"
        intDgtGrpng = 1

        Dim intCnt As Long
        Dim strCurr As String, strDigits As String

        Dim dblCurr As Double
        Dim intCval As Integer
        Dim IsChar As Boolean
        Dim strSign As String
        Dim strDecVal As String

        If ((chrDcml = "Y") Or (chrDcml = "y")) Then
            strDigits = ""
            ' Empty or non-numeric input makes CDbl throw to the caller, as nothing in this method
            ' catches it.
            dblCurr = Math.Round(CDbl(curr), 2)
            curr = CStr(dblCurr)
            ' The fraction is located by the "." in the rounded text. A whole amount has none and
            ' gets ".00", and a one-digit fraction such as ".5" is padded to ".50".
            intCval = InStr(curr, ".")
            If Not (intCval = 0) Then
                strDecVal = Mid$(curr, intCval)
            Else
                strDecVal = ".00"
            End If
            If Len(strDecVal) = 2 Then strDecVal = strDecVal & "0"
            Dim dblRem As Double
            dblRem = 0
            If Not curr = "" Then
                dblRem = CDbl(curr)
                intCnt += dblRem
            End If

            ' The sign is kept apart so the digits can be grouped on the absolute whole part and
            ' the "-" put back in front.
            If (dblRem < 0) Then
                strSign = "-"
            Else : strSign = ""
            End If

            ' Copies the text of dblRem into strDigits, dropping any "," so that CDbl on the next
            ' step reads a plain number.
            For intCnt = 1 To Len(CStr(dblRem / intDgtGrpng))
                If Not (Mid(CStr(dblRem / intDgtGrpng), intCnt, 1) = ",") Then
                    strDigits = strDigits & Mid(CStr(dblRem / intDgtGrpng), intCnt, 1)
                End If
            Next
            Dim strWhole As String, strVal1 As String
            ' Only the integer part is grouped. Floor of the absolute value drops the fraction,
            ' which is re-attached from strDecVal at the end.
            strWhole = strSign & Math.Floor(Math.Abs(CDbl(strDigits)))


            Dim intCntr As Integer, intLen As Integer, intDgts As Integer
            intCntr = 0

            intLen = Len(strWhole)




            ' The "-" checks stop a comma landing in front of the sign. For "-123", position 1 is
            ' the fourth from the right but holds "-", giving "-123.00", while "-1234.5" becomes
            ' "-1,234.50".
            For intDgts = intLen To 1 Step -1
                If intDgts = intLen - 3 Then
                    If Not (Mid(strWhole, intDgts, 1) = "-") Then
                        strVal1 = strVal1 & ","
                    End If
                    IsChar = True
                End If
                If IsChar = True Then
                    If (intCntr Mod 2 = 0 And Not (intCntr = 0)) Then
                        If Not (Mid(strWhole, intDgts, 1) = "-") Then
                            strVal1 = strVal1 & ","
                        End If
                    End If
                    intCntr = intCntr + 1
                End If

                strVal1 = strVal1 & Mid(strWhole, intDgts, 1)


            Next
            Dim NewStr As String
            ' strVal1 was built last digit first, so reading it backwards restores left-to-right
            ' order.
            For i = Len(strVal1) To 1 Step -1
                NewStr = NewStr & Mid(strVal1, i, 1)
            Next


            ' strDecVal always starts with "." and intDgtGrpng is 1, so the decimals are always
            ' appended.
            If (Not (strDecVal = "0") And intDgtGrpng = 1) Then
                strCurr = NewStr + strDecVal
            Else : strCurr = NewStr
            End If
            Return strCurr

        End If

        Return curr

    End Function
#End Region

#Region "Function for Formatting the Currency without Comma"

    ''' <summary>
    ''' Follows the same steps as FnFormatCurr, but both comma points append nothing, so the result
    ''' is a sign, the whole digits and a two-place fraction with no separators. For example,
    ''' "1234567.5" gives "1234567.50" and "-1234.5" gives "-1234.50".
    ''' </summary>
    Public Function FnFormatCurrWCma(ByVal curr As String) As String

        '*****************************************************************
        '*    FUNCTION NAME     :   FnFormatCurrWCma
        '*    DATE CREATED      :   11th January 2003
        '*    DESCRIPTION       :   Function for Formatting the Currency without Comma
        '* ArgsIn              : curr ( Currency Amount )
        '*  ArgsOut             : Function Name  (  String )
        '*****************************************************************

        Dim chrDcml As Char, intDgtGrpng As Integer
        chrDcml = "Y"
        intDgtGrpng = 1

        Dim intCnt As Long
        Dim strCurr As String, strDigits As String

        Dim dblCurr As Double
        Dim intCval As Integer
        Dim IsChar As Boolean
        Dim strSign As String
        Dim strDecVal As String

        If ((chrDcml = "Y") Or (chrDcml = "y")) Then
            strDigits = ""
            dblCurr = Math.Round(CDbl(curr), 2)
            curr = CStr(dblCurr)
            intCval = InStr(curr, ".")
            If Not (intCval = 0) Then
                strDecVal = Mid$(curr, intCval)
            Else
                strDecVal = ".00"
            End If
            If Len(strDecVal) = 2 Then strDecVal = strDecVal & "0"
            Dim dblRem As Double
            dblRem = 0
            If Not curr = "" Then
                dblRem = CDbl(curr)
                intCnt += dblRem
            End If

            If (dblRem < 0) Then
                strSign = "-"
            Else : strSign = ""
            End If

            For intCnt = 1 To Len(CStr(dblRem / intDgtGrpng))
                If Not (Mid(CStr(dblRem / intDgtGrpng), intCnt, 1) = ",") Then
                    strDigits = strDigits & Mid(CStr(dblRem / intDgtGrpng), intCnt, 1)
                End If
            Next
            Dim strWhole As String, strVal1 As String
            strWhole = strSign & Math.Floor(Math.Abs(CDbl(strDigits)))


            Dim intCntr As Integer, intLen As Integer, intDgts As Integer
            intCntr = 0

            intLen = Len(strWhole)




            ' Reversing here and again below cancels out, so NewStr ends up equal to strWhole.
            For intDgts = intLen To 1 Step -1
                If intDgts = intLen - 3 Then
                    If Not (Mid(strWhole, intDgts, 1) = "-") Then
                        strVal1 = strVal1
                    End If
                    IsChar = True
                End If
                If IsChar = True Then
                    If (intCntr Mod 2 = 0 And Not (intCntr = 0)) Then
                        If Not (Mid(strWhole, intDgts, 1) = "-") Then
                            strVal1 = strVal1
                        End If
                    End If
                    intCntr = intCntr + 1
                End If

                strVal1 = strVal1 & Mid(strWhole, intDgts, 1)


            Next
            Dim NewStr As String
            For i = Len(strVal1) To 1 Step -1
                NewStr = NewStr & Mid(strVal1, i, 1)
            Next


            If (Not (strDecVal = "0") And intDgtGrpng = 1) Then
                strCurr = NewStr + strDecVal
            Else : strCurr = NewStr
            End If
            Return strCurr

        End If

        Return curr

    End Function
#End Region

#Region "Function for Fetching the Data From The Database Tables"

    ''' <summary>
    ''' Opens a connection on MBRController, runs the procedure with the positional values in
    ''' colparamVal and returns the DataSet. Finally runs after the Return value is taken, then
    ''' disposes dsFetchValue and closes the connection. A failure is re-raised with its error
    ''' number.
    ''' </summary>
    Public Function fnspRtnDs(ByVal strprocName As String, ByRef colparamVal As Collection) As DataSet

        '*****************************************************************
        '*    FUNCTION NAME        : FnspRtnDs
        '*    DATE CREATED         : 9th December 2002
        '*    DESCRIPTION          : The Function for the Data Retrival
        '* ArgsIn              : strprocName (Stored Procedure for the data fetch )
        '*                       colparamVal()(Collection for Holding the values) 
        '*  ArgsOut            : DataSet
        '*****************************************************************

        Try
            objconn = New SqlConnection
            objda.FuncOpenConnection(MBRController, objconn)
            dsFetchValue = objda.FuncSPRtnDS(objconn, strprocName, colparamVal)
            Return dsFetchValue
        Catch
            Err.Raise(Err.Number)
            Throw
        Finally
            dsFetchValue.Dispose()
            objconn.Close()
            objconn = Nothing
        End Try

    End Function

#End Region

#Region "Function for Fetching the Data For SPs with SqlParameters "

    ''' <summary>
    ''' Builds its own StoredProcedure SqlCommand, attaches each SqlParameter and fills a new
    ''' DataSet through a SqlDataAdapter that uses the connection opened just before.
    ''' </summary>
    Public Function fnspRtnDs(ByVal strprocName As String, ByVal sqlParam() As SqlParameter) As DataSet

        '*****************************************************************
        '*    FUNCTION NAME        : FnspRtnDs
        '*    DATE CREATED         : 9th December 2002
        '*    DESCRIPTION          : The Function for the Data Retrival
        '* ArgsIn              : strprocName (Stored Procedure for the data fetch )
        '*                       sqlParam()(Array of SqlParameters) 
        '*  ArgsOut            : DataSet
        '*****************************************************************

        Dim dsResult As New DataSet
        Dim sqlcmd As New SqlCommand
        Dim sdaInst As New SqlDataAdapter

        Try
            Dim sqlErr As SqlParameter

            Try
                objconn = New SqlConnection
                objda.FuncOpenConnection(MBRController, objconn)
                sqlcmd = New SqlCommand(strprocName, objconn)
                sqlcmd.CommandType = CommandType.StoredProcedure

                ' A SqlParameter can belong to only one command's collection at a time, so each
                ' call needs parameter objects not already added to another command. A Nothing
                ' array makes For Each throw, which the catch re-raises.
                For Each sqlErr In sqlParam
                    sqlcmd.Parameters.Add(sqlErr)
                Next

                sdaInst = New SqlDataAdapter(sqlcmd)
                sdaInst.Fill(dsResult)
                Return dsResult
            Catch exp As Exception
                Err.Raise(Err.Number)
            End Try
        Finally
            ' Clearing dsResult here does not change what the caller receives, because the Return
            ' value was already taken. dsFetchValue is disposed even though this overload never
            ' fills it.
            dsFetchValue.Dispose()
            dsResult = Nothing
            sqlcmd = Nothing
            objconn.Close()
            objconn = Nothing
        End Try


    End Function

#End Region

#Region "Function for Fetching the Data NO Parameters"

    ''' <summary>
    ''' Same pattern as the Collection overload, for procedures that take no parameters.
    ''' </summary>
    Public Function fnspRtnDs(ByVal strprocName As String) As DataSet

        '*****************************************************************
        '*    FUNCTION NAME        : FnspRtnDs
        '*    DATE CREATED         : 9th December 2002
        '*    DESCRIPTION          : The Function for the Data Retrival
        '* ArgsIn              : strprocName (Stored Procedure for the data fetch )
        '*  ArgsOut            : DataSet
        '*****************************************************************

        Try
            objconn = New SqlConnection
            objda.FuncOpenConnection(MBRController, objconn)
            dsFetchValue = objda.FuncSPRtnDS(objconn, strprocName)
            Return dsFetchValue
        Catch
            Err.Raise(Err.Number)
            Throw
        Finally
            dsFetchValue.Dispose()
            objconn.Close()
            objconn = Nothing
        End Try
    End Function

#End Region

#Region "Function for Executing the Store Procedure"

    ''' <summary>
    ''' Runs an update-type procedure through FuncExecuteSP with UdtCnnType.Updation on
    ''' MBRController. Any exception becomes False, so callers learn only success or failure and not
    ''' the error; the connection is closed either way.
    ''' </summary>
    Public Function fnexecuteSp(ByVal strprocName As String, ByVal colparamVal As Collection) As Boolean

        '*****************************************************************
        '*    FUNCTION NAME      :   fnexecuteSp
        '*    DATE CREATED       :   20th January 2003
        '*    DESCRIPTION        :   The Function for Executing Store Procedures
        '*            These stored procedures are used for inserting tuples in 
        '*            relations and modifying tuples in relations.
        '*  ArgsIn             :  strprocName(String) 
        '*                        colparamVal (Collection)
        '*  ArgsOut            : Function name(Boolean)          
        '*****************************************************************

        Try
            objconn = New SqlConnection
            objda.FuncOpenConnection(MBRController, objconn)
            objda.FuncExecuteSP(objconn, strprocName, colparamVal, DataAccess.UdtCnnType.Updation)
            Return True
        Catch
            Return False
        Finally
            objconn.Close()
            objconn = Nothing
        End Try

    End Function
#End Region

#Region "Function for Fetching the Data From The Database Tables"

    ''' <summary>
    ''' Same as the Collection overload of fnspRtnDs, but opens the connection with MBRInbound;
    ''' colparamVal is passed ByRef on to FuncSPRtnDS.
    ''' </summary>
    Public Function fnspRtnDsInDB(ByVal strprocName As String, ByRef colparamVal As Collection) As DataSet

        '*****************************************************************
        '*    FUNCTION NAME        : fnspRtnDsInDB
        '*    DATE CREATED         : 18th Aug 2008
        '*    DESCRIPTION          : The Function for the Data Retrival From InBound DB
        '* ArgsIn              : strprocName (Stored Procedure for the data fetch )
        '*                       colparamVal()(Collection for Holding the values) 
        '*  ArgsOut            : DataSet
        '*****************************************************************

        Try
            objconn = New SqlConnection
            objda.FuncOpenConnection(MBRInbound, objconn)
            dsFetchValue = objda.FuncSPRtnDS(objconn, strprocName, colparamVal)
            Return dsFetchValue
        Catch
            Err.Raise(Err.Number)
            Throw
        Finally
            dsFetchValue.Dispose()
            objconn.Close()
            objconn = Nothing
        End Try

    End Function

#End Region

#Region "Function for Fetching the Data NO Parameters InBound"

    ''' <summary>
    ''' No-parameter read against MBRInbound, with the same disposal and re-raise behaviour as
    ''' fnspRtnDs.
    ''' </summary>
    Public Function fnspRtnDsInDB(ByVal strprocName As String) As DataSet

        '*****************************************************************
        '*    FUNCTION NAME        : fnspRtnDsInDB
        '*    DATE CREATED         : 18th Aug 2008
        '*    DESCRIPTION          : The Function for the Data Retrival From InBound DB
        '* ArgsIn              : strprocName (Stored Procedure for the data fetch )
        '*  ArgsOut            : DataSet
        '*****************************************************************

        Try
            objconn = New SqlConnection
            objda.FuncOpenConnection(MBRInbound, objconn)
            dsFetchValue = objda.FuncSPRtnDS(objconn, strprocName)
            Return dsFetchValue
        Catch
            Err.Raise(Err.Number)
            Throw
        Finally
            dsFetchValue.Dispose()
            objconn.Close()
            objconn = Nothing
        End Try

    End Function

#End Region

#Region "Function for Executing the Store Procedure in InBound"

    ''' <summary>
    ''' Update-type execution against MBRInbound. As in fnexecuteSp, every error collapses to False
    ''' and the connection is closed in Finally.
    ''' </summary>
    Public Function fnexecuteSpInDB(ByVal strprocName As String, ByVal colparamVal As Collection) As Boolean

        '*****************************************************************
        '*    FUNCTION NAME      :   fnexecuteSpInDB
        '*    DATE CREATED       :   18th Aug 2008
        '*    DESCRIPTION        :   The Function for Executing Store Procedures
        '*            These stored procedures are used for inserting tuples in 
        '*            relations and modifying tuples in relations.
        '*  ArgsIn             :  strprocName(String) 
        '*                        colparamVal (Collection)
        '*  ArgsOut            : Function name(Boolean)          
        '*****************************************************************
        Try
            objconn = New SqlConnection
            objda.FuncOpenConnection(MBRInbound, objconn)
            objda.FuncExecuteSP(objconn, strprocName, colparamVal, DataAccess.UdtCnnType.Updation)
            Return True
        Catch
            Return False
        Finally
            objconn.Close()
            objconn = Nothing
        End Try

    End Function
#End Region

End Class
End Namespace
