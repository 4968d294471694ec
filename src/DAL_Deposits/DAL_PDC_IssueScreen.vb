' Declares a data-access class that derives from MarshalByRefObject. FnInitComp reads the
' connection string and database type from configuration and builds a DataAccess object set to
' that type. The screen's schema text is held in a plain property.
Imports TTDataAccess
Imports WELNONOFRW
Imports WELNONO.DAL_WELNONO
Imports WELNONO.BRValidation

Namespace DAL_Deposits
Public Class DAL_PDC_IssueScreen
    Inherits MarshalByRefObject
    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2), StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam, colparamName As Collection
    Dim cnSQL As New SqlClient.SqlConnection
    Dim Coln() As Collection
    Dim DS As New DataSet
    Dim _ScrXmlSchema As String
    Dim strerrmsg, strmsgparam1, strmsgparam2, strerrmsg1 As String
    Dim objBConfg As New FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New FRW.TTDeveloper.StrManip
    Dim objdb As New DataAccess
    Dim objTxn As New FRW.TTDataAccess.DAComCon
    Dim objbr As New BRValidation.ClsBRValidation

    ''' <summary>
    ''' Call this first if code depends on P_CnStr, P_strType or the database type of objdb, because
    ''' it replaces the objdb created at construction; with no As clause and no Return, it returns
    ''' Nothing.
    ''' </summary>
    Public Function FnInitComp()

        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New DataAccess
            ' CInt throws if the configured type is not numeric text, and the bare Throw below
            ' rethrows that exception with its stack trace intact.
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

End Class
End Namespace
