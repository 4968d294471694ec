' Holds per-instance working state: language and XML strings, result codes, parameter collections,
' user and screen identifiers, and helper objects built at construction. DAL_DepAcctCreation
' creates one of these for each of its own instances.
Imports WELNONOFRW
Imports WELNONO.WELNONOGEN
Imports TTDataAccess


''' <summary>
''' Sits directly in the WELNONO namespace and does not inherit MarshalByRefObject.
''' </summary>
Public Class DAL_IntRoutines
    Dim dsOM As New DataSet
    Dim strLang, StrXML As String
    Dim p_Result, intResult As Integer
    Dim colParam, colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim strTName As String
    Dim StrErrMsg As String
    Private XMLSchema As String

    Dim StrRet(2), StrLclRet(2) As String
    Dim strUnqID, strUsrID, strMnuID, strScrID, strLogDt, strOPRTN As String
    Dim strcshid As String
    Dim objTxn As New FRW.TTDataAccess.DAComCon
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New clsWELNONOGEN
    Dim objTTDepr As New FRW.TTDeveloper.StrManip
End Class
