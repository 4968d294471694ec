' Wraps stored-procedure lookups and sequence numbering. Each lookup fills the shared DSObj
' through objtxn.FuncSPRtnDS and returns either the DataSet or a status array: StrRet(0) is "-1"
' with StrRet(1) holding the XML when rows come back, and "0" when none do. FnSetID and
' FnSetAutoNum go through objseq; FnSetAutoNum fetches a candidate value first and then runs the
' same confirmation step that FnSetID uses. Because DSObj, colParam and StrRet are instance
' fields, each call overwrites what the previous call left in them.
Imports System.Xml
Imports WELNONOFRW
Imports WELNONO.DAL_WELNONO
Imports TTDataAccess
Namespace DEPOSITS_DAL
    Public Class DAL_Jointdetails
        Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
        Dim ObjWELNONO As New clsWELNONO
        Dim objtll As New FRW.TTDeveloper.StrManip
        ''' <summary>
        ''' This sequence helper backs both FnSetID and FnSetAutoNum.
        ''' </summary>
        Dim objseq As New FRW.TTSeqCreator.DAComCon_SeqCreator
        Dim objtxn As New FRW.TTDataAccess.DAComCon
        Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
        Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
        Dim objbr As New BRValidation.ClsBRValidation
        Dim objuna As New FRW.TTUnAuthorized.TTUnAuthorized
        Dim DSObj As DataSet
        Dim objds As DataSet
        Dim dsgrid As New DataSet
        Dim colResult() As Collection
        Dim colParam As Collection
        Dim colparamname As Collection
        Dim colnEntVar() As Collection
        Dim lngRows, lngCols, lngloop As Long
        Dim _ScrXmlSchema As String
        Dim intResult As Integer
        Dim P_blnLog As Boolean
        ''' <summary>
        ''' The lookup functions return this field itself, so every caller gets the same three-slot
        ''' array, and a later call changes what an earlier caller holds.
        ''' </summary>
        Dim StrRet(2), StrLclRet(2) As String
        ''' <summary>
        ''' As New applies to each name in the list, so ds and dsup each get their own new DataSet.
        ''' </summary>
        Dim ds, dsup As New DataSet
        Dim result As Integer
        Dim uniqueid, strerrmsg, strscreen, strCrtdBy, strCrtdDt, strTblName As String
        Dim strxmlstring, Strgrid, strbrid, strprid, strAcctid, strsubid, StrConv, strguardid As String
        Dim strMenuID, strDatetime, strMnuID, strLang, strmode As String
        Dim StrChkApp(2) As String
        Dim strOPRTN As String
        Dim dss, dsby As DataSet, dsom As New DataSet
        Dim objdss As DataSet

        ''' <summary>
        ''' Passes the caller's colparam straight to SAM_sFetchCusDetls, then sets DataSetName to
        ''' DETAIL and renames the first table to DEP_tDepJointHldrDetl; if no table comes back,
        ''' Tables(0) throws and the exception is rethrown.
        ''' </summary>
        Public Function FuncSelJointHolderrecords(ByVal uniqueid As String, ByVal colparam As Collection) As DataSet
            Try
                DSObj = New DataSet

                DSObj = objtxn.FuncSPRtnDS(uniqueid, "SAM_sFetchCusDetls", colparam)
                ' When a DataSet is written as XML, DataSetName becomes the root element and table
                ' names become the row elements, so these names shape any XML built from the
                ' result.
                DSObj.DataSetName = "DETAIL"
                DSObj.Tables(0).TableName = "DEP_tDepJointHldrDetl"
                Return DSObj
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Looks up strBrID through sSelBrName; for example, one returned row gives StrRet = {"-1",
        ''' xml, previous value}, and no rows gives StrRet(0) = "0".
        ''' </summary>
        Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
            Try

                DSObj = New DataSet
                colParam = New Collection
                colParam.Add(strBrID)
                DSObj = objtxn.FuncSPRtnDS(struniqueid, "sSelBrName", colParam)
                If DSObj.Tables.Count <> 0 Then
                    If DSObj.Tables(0).Rows.Count <> 0 Then
                        StrRet(0) = "-1"
                        StrRet(1) = objtll.FnDSToXML(DSObj)
                        Return StrRet
                    Else
                        ' StrRet(1) is not reset on this path, so it still holds whatever an
                        ' earlier call stored there.
                        StrRet(0) = "0"
                        Return StrRet
                    End If

                End If
            Catch ex As Exception
                Throw
            End Try
        End Function

        Function FnChkAccttype(ByVal struniqueid As String, ByVal strAcctype As String) As String()
            Try
                DSObj = New DataSet
                colParam = New Collection
                colparamname = New Collection
                ' The name @P_AcctType goes only into colparamname, which is not passed, so
                ' strAcctype reaches the procedure by position.
                colparamname.Add("@P_AcctType")
                colParam.Add(strAcctype)
                DSObj = objtxn.FuncSPRtnDS(struniqueid, "DEP_schkjointAcctType", colParam)
                If DSObj.Tables.Count <> 0 Then
                    If DSObj.Tables(0).Rows.Count <> 0 Then
                        ' Only the first row's IsJnHldrReq is checked: a value equal to "Y"
                        ' returns "-1" with the XML, and any other value returns "0".
                        If DSObj.Tables(0).Rows(0).Item("IsJnHldrReq") = "Y" Then
                            StrRet(0) = "-1"
                            StrRet(1) = objtll.FnDSToXML(DSObj)
                            Return StrRet
                        Else
                            StrRet(0) = "0"
                            Return StrRet
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw
            End Try
        End Function

        Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property

        ''' <summary>
        ''' Sends strCurVal to objseq.SetNextValue for strPurpose and strBrID, with an empty fourth
        ''' argument, then turns the XML reply into a DataSet and reads its first row; for example,
        ''' with strCurVal A0004 and a reply of Changed=1, Value=A0005, the result is A0005.
        ''' </summary>
        Function FnSetID(ByVal strUniqueID As String, ByVal strCurVal As String, ByVal strPurpose As String, Optional ByVal strBrID As String = "") As String
            Try
                Dim dsValue As New DataSet
                Dim strnewVal As String
                dsValue = objtll.FnXMLToDS(objseq.SetNextValue(strUniqueID, strCurVal, strPurpose, "", strBrID))
                ' If the reply has no table or no row, Tables(0) or Rows(0) throws here, and the
                ' exception goes back to the caller.
                If dsValue.Tables(0).Rows(0).Item("Changed") <> "0" Then
                    strnewVal = dsValue.Tables(0).Rows(0).Item("Value")
                Else
                    ' A Changed value of "0" means strCurVal is returned unchanged.
                    strnewVal = strCurVal
                End If
                Return strnewVal
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Runs the same SAM_sSelPrID lookup as DAL_DepAcctCreation.Fn_sSelPrID, but reports the
        ''' result through the shared StrRet array instead of returning XML or an empty string.
        ''' </summary>
        Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrID As String) As String()
            Try
                DSObj = New DataSet
                colParam = New Collection
                colparamname = New Collection
                colParam.Add(strPrID)

                DSObj = objtxn.FuncSPRtnDS(struniqueid, "SAM_sSelPrID", colParam)
                If DSObj.Tables.Count <> 0 Then
                    If DSObj.Tables(0).Rows.Count <> 0 Then
                        StrRet(0) = "-1"
                        StrRet(1) = objtll.FnDSToXML(DSObj)
                        Return StrRet
                    Else
                        StrRet(0) = "0"
                        Return StrRet
                    End If

                End If
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Works in two steps: GetNextValue supplies a candidate Value, then SetNextValue checks it
        ''' as FnSetID does; for example, a candidate of 101 with a reply of Changed=0 returns 101.
        ''' The declared type is Object, but the value returned is a String.
        ''' </summary>
        Function FnSetAutoNum(ByVal strUnqID As String, ByVal strPurpose As String, Optional ByVal strBrID As String = "") As Object
            Try
                Dim dsValue As New DataSet
                Dim dsChanged As New DataSet
                Dim strnewVal As String
                dsValue = objtll.FnXMLToDS(objseq.GetNextValue(strUnqID, strPurpose, strBrID))
                ' The first reply is checked for a table and a row, but the second reply below is
                ' read without those checks.
                If dsValue.Tables.Count > 0 Then
                    If dsValue.Tables(0).Rows.Count > 0 Then
                        strnewVal = dsValue.Tables(0).Rows(0).Item("Value")
                        dsChanged = objtll.FnXMLToDS(objseq.SetNextValue(strUnqID, strnewVal, strPurpose, "", strBrID))
                        If dsChanged.Tables(0).Rows(0).Item("Changed") <> "0" Then
                            strnewVal = dsChanged.Tables(0).Rows(0).Item("Value")
                        End If
                        Return strnewVal
                    End If
                End If
            Catch ex As Exception
                Throw
            Finally
            End Try
        End Function

    End Class
End Namespace
