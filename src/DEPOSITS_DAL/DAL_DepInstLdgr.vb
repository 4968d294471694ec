' Declares a class that derives from MarshalByRefObject. It holds helper objects, parameter and
' result collections, and return-array fields. The screen schema string is read and written
' through a plain property.
Imports WELNONO.DAL_WELNONO
Imports WELNONO.BRValidation
Imports WELNONOFRW
Imports TTDataAccess


Namespace DEPOSITS_DAL
    Public Class DAL_DepInstLdgr
        Inherits MarshalByRefObject

        Dim objTDll As New FRW.TTDeveloper.StrManip
        Dim objBnkSys As New DAL_WELNONO.clsWELNONO
        Dim objTxn As New FRW.TTDataAccess.DAComCon
        ''' <summary>
        ''' This field has no New, unlike the helpers around it, so it is Nothing until something
        ''' assigns it.
        ''' </summary>
        Dim objSeq As FRW.TTSeqCreator.clsDAL_SeqCreator
        Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
        Dim DSObj As DataSet
        Dim colResult() As Collection
        Dim colParam As Collection
        Dim colParamName As Collection
        Dim intResult As Integer

        Dim p_Result As Integer
        Dim StrRet(2), StrLclRet(2) As String
        Dim StrErrMsg As String
        Dim XMLSchema As String
        Property ScrXmlSchema() As String
            Get
                Return XMLSchema
            End Get
            Set(ByVal Value As String)
                XMLSchema = Value
            End Set
        End Property

    End Class
End Namespace
