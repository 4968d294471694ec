Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.math
''' <summary>
''' Reads product master records and their history, checks top levels and issues sequence IDs. DSObj
''' and colParam are shared fields that each call overwrites.
''' </summary>
Public Class DAL_ProductEntity
    '*****This Dataset is used to get values from DB using SP name and its Parma values
    Private objDB As New DataAccess
    '*****This class used for Error Messaging.
    '*****Using this class getting Error message description.
    Private objErr As New ErrorHandler
    '*****This class is used for getting connection string and DB tool type string and Log history Tool string.
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    '*****This class used For converting Dataset to XML 
    '*****Getting values from DATASET moving to COLLECTION variable Assigning values within TTDPR.DLL
    Private objtll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    '*****This class is used for generated seq key.
    Private objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    '*****This class used for executing SP by passing particular Collection Parameter values
    Private objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    '*****In Business Pattern initialised values be MOVED from XML to schema using TTXML.DLL 
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    'In Business Pattern class is used for getting Form generation values
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    'Unauthorised Record. To call the unauth COM
    Private objuna As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    '*****objbr variable is declared in If CREATE or Delete is for savecreate variable
    Private objbr As New WELNONO.BRValidation.ClsBRValidation
    Private DSObj As DataSet
    Private objds As DataSet
    Private DRSQL As SqlDataReader
    Private DROLE As OleDbDataReader
    Private colResult() As Collection
    Private colParam As Collection
    Private colparamname As Collection
    Private colnEntVar() As Collection
    Private lngRows As Long
    Private lngCols As Long
    Private lngloop As Long
    Private _ScrXmlSchema As String
    Private intResult As Integer
    '*****The whole array should not be passed to BS for security purpose
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private strDatetime As String
    Private ds As New DataSet
    Private dsup As New DataSet
    Private result As Integer
    Private uniqueid As String
    Private strerrmsg As String
    Private strscreen As String
    Private strCrtdBy As String
    Private strCrtdDt As String
    Private strTblName As String
    Private strxmlstring As String
    Private strmode As String
    Private strLang As String
    Private dss As DataSet
    Private dsby As DataSet
    Private objdss As DataSet


    'Get/Set to retrieve BS_ScrData_Input.xml Schema for Backup operation
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the next sequence value for strPurpose, optionally for one branch. An empty strBrID
    ''' is passed on as given. Returns Nothing when the sequence result has no rows.
    ''' </summary>
    Public Function FnGenID(ByVal strUniqueID As String, ByVal strPurpose As String, Optional ByVal strBrID As String = "") As String

        Try
            Dim dsDetl As New DataSet

            ' The sequence creator answers in XML, so it is turned back into a DataSet before
            ' column "Value" of the first row is read.
            dsDetl = objtll.FnXMLToDS(objseq.GetNextValue(strUniqueID, strPurpose, strBrID), "")
            If dsDetl.Tables.Count > 0 Then
                If (dsDetl.Tables(0).Rows.Count > 0) Then
                    Return CType(dsDetl.Tables(0).Rows(0).Item("Value"), String)
                End If
            End If
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Sets the sequence for strPurpose from strCurVal. When "Changed" is "0", the caller's value
    ''' comes back. Otherwise the stored value wins: strCurVal "105" with Changed "1" and Value
    ''' "106" returns "106".
    ''' </summary>
    Public Function FnSetID(ByVal strUniqueID As String, ByVal strCurVal As String, ByVal strPurpose As String, Optional ByVal strBrID As String = "") As String
        Try
            Dim dsDetl As New DataSet

            dsDetl = objtll.FnXMLToDS(objseq.SetNextValue(strUniqueID, strCurVal, strPurpose, "", strBrID), "")
            ' Expects at least one row. An empty result raises an exception, which the Catch
            ' rethrows.
            If dsDetl.Tables(0).Rows(0).Item("Changed") <> "0" Then
                Return dsDetl.Tables(0).Rows(0).Item("Value")
            Else
                Return strCurVal
            End If
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Returns a three-element array. Element 0 is -1 when product rows exist and 0 when there are
    ''' none, and element 1 holds the XML. With no tables the result is Nothing.
    ''' </summary>
    Public Function FuncSelProductMst(ByVal uniqueid As String, ByVal colparam As Collection) As String()

        Try
            DSObj = New DataSet
            Dim strResult(2) As String
            DSObj = objtxn.FuncSPRtnDS(uniqueid, "SAM_SelPrdMSt_SEL", colparam)
            If DSObj.Tables.Count <> 0 Then
                If DSObj.Tables(0).Rows.Count > 0 Then
                    strResult(0) = -1
                    ' These names become the XML element names. The procedure must return a second
                    ' table, or renaming it throws.
                    DSObj.DataSetName = "DETAIL"
                    DSObj.Tables(0).TableName = "SAM_tProductMst"
                    DSObj.Tables(1).TableName = "SAM_tPrdParams"
                    strResult(1) = objtll.FnDSToXML(DSObj)
                    Return strResult
                Else
                    strResult(0) = 0
                    Return strResult
                End If
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' There is no emptiness check here, so SAM_sSelPrdMstHis_SEL must return at least two tables.
    ''' </summary>
    Public Function FuncGetHisProductMst(ByVal struniqueid As String, ByVal colparam As Collection) As DataSet

        Try
            DSObj = New DataSet
            DSObj = objtxn.FuncSPRtnDS(struniqueid, "SAM_sSelPrdMstHis_SEL", colparam)
            DSObj.DataSetName = "DETAIL"
            DSObj.Tables(0).TableName = "SAM_tProductMst"
            DSObj.Tables(1).TableName = "SAM_tPrdParams"
            Return DSObj
        Catch ex As Exception
            Throw
        End Try

    End Function

    '**********************************************************************************

    '* Table Name                : SAM_tProductMst 
    '* Method Name               : FnChkToplvl
    '* Objective                 : Check for Top Level
    '* Input Parameters          : 
    '* Date Created              : 06/05/2008

    '**********************************************************************************


    Public Function FnChkToplvl(ByVal struniqueid As String, ByVal strtop As String) As String

        Try
            DSObj = New DataSet
            colParam = New Collection
            colParam.Add(strtop)
            ' The result follows the same rule as the product ID lookups: XML when rows exist, an
            ' empty string when there are none, and Nothing when there is no table.
            DSObj = objtxn.FuncSPRtnDS(struniqueid, "SAM_sChkTopLevel", colParam)
            If DSObj.Tables.Count <> 0 Then
                If DSObj.Tables(0).Rows.Count > 0 Then
                    Return objtll.FnDSToXML(DSObj)
                Else
                    Return ""
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds ItmName as a string column to the first table and fills only its first row. The table
    ''' needs a row, and a name that already exists makes Columns.Add throw.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fills the new column on every row of the first table. An empty ItmVal still adds the column
    ''' but leaves every cell DBNull.
    ''' </summary>
    Private Function FnAssignToDS1(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            Dim intRecCount As Integer
            For intRecCount = 0 To DSet.Tables(0).Rows.Count - 1
                If ItmVal <> "" Then
                    DSet.Tables(0).Rows(intRecCount).Item(ItmName) = ItmVal.ToString
                End If
            Next
        Catch
            Throw
        End Try

    End Function


End Class
