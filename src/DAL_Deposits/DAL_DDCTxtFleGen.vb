' Looks up a branch through the SAM_sCOMBranchName stored procedure, passing only the branch ID as
' a positional value, and reports the outcome in the shared StrLclRet array. Element 0 is "-1"
' when the first table has rows, with element 1 holding the whole DataSet as XML, and "0" when no
' table or no row comes back.
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports System.Data.SqlClient
Imports System.Data.OleDb 

Namespace DAL_Deposits
Public Class DAL_DDCTxtFleGen
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objBr As New WELNONO.BRValidation.ClsBRValidation
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim DSobj As New DataSet
    Dim StrLclRet(2) As String

    Dim colParam As Collection
    Dim colparamname As Collection

    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Try
            DSobj = New DataSet

            colParam = New Collection
          
            colParam.Add(strBrID)

            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sCOMBranchName", colParam)

            If (DSobj.Tables.Count <> 0) Then


                If (DSobj.Tables(0).Rows.Count <> 0) Then
                    ' StrLclRet is a class field, so a "0" result leaves element 1 holding the XML
                    ' from any earlier successful call on this instance.
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = ObjTTdll.FnDSToXML(DSobj)

                    Return StrLclRet
                Else
                    StrLclRet(0) = "0"
                    Return StrLclRet
                End If
            Else
                StrLclRet(0) = "0"
                Return StrLclRet
            End If
        Catch exp As Exception
            Throw
        End Try
    End Function

 

End Class
End Namespace
