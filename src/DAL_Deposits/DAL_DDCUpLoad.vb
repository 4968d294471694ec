' Fetches the upload detail rows for a branch, DDC ID, serial number and business date through the
' DEP_sSelDDCUpLoadDetl stored procedure and returns them as one XML string. It also carries a
' screen schema string through ScrXmlSchema. The lookup rebuilds the DSobj, colParam and
' colparamname fields on each call.
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.VisualBasic

Namespace DAL_Deposits
Public Class DAL_DDCUpLoad
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objBr As New WELNONO.BRValidation.ClsBRValidation
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim DSobj As New DataSet
    Dim StrLclRet(2) As String
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim StrRetValue As String
    Dim colnEntVar() As Collection
    Dim Result As Integer
    Dim strerrmsg As String
    Dim intResult As Integer
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim ds As New DataSet
    Dim strlang As String
    Dim StrRet(2) As String
    Dim mode As String
    Dim strCrtdDtTime As String
    Dim XMLSchema As String
    Dim StrMode As String
    Dim strBRXML As String

    Public Function Fn_DEP_sSelDDCUpLoadDetl(ByVal uniqueid As String, ByVal strBrId As String, ByVal StrDDCId As String, ByVal StrSlNo As String, ByVal StrBusnsDt As String) As String
        Try
            colParam = New Collection
            colparamname = New Collection

            colparamname.Add("@p_BrID")
            colparamname.Add("@P_DDCID")
            colparamname.Add("@P_SlNo")
            colparamname.Add("@P_BusnsDt")


            ' The values are added in the same order as the names above, and only colParam is
            ' passed to the procedure call, so this order is the order the procedure receives them
            ' in.
            colParam.Add(strBrId)
            colParam.Add(StrDDCId)
            colParam.Add(StrSlNo)
            colParam.Add(StrBusnsDt)

            
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(uniqueid, "DEP_sSelDDCUpLoadDetl", colParam)
            If DSobj.Tables.Count <> 0 Then
                ' The DataSet and table names are set before conversion so that FnDSToXML receives
                ' them. The table is renamed only when it has rows, so an empty result keeps
                ' whatever name the call gave it.
                DSobj.DataSetName = "DETAIL"
                If DSobj.Tables.Count > 0 Then
                    If DSobj.Tables(0).Rows.Count > 0 Then
                        DSobj.Tables(0).TableName = "Dep_tDDCUpLoad"
                    End If
                End If
            End If
            ' An empty result is still converted and returned as XML rather than signalled
            ' separately.
            Return ObjTTdll.FnDSToXML(DSobj)

        Catch exp As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property


End Class
End Namespace
