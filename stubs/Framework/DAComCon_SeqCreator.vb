' Stands in for the framework's WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator: numbers counted per
' purpose and branch, from 1, in the running program, answered as XML.
Imports System.Collections.Generic

Namespace WELNONOFRW.FRW.TTSeqCreator
    Public Class DAComCon_SeqCreator
        Private Shared ReadOnly taken As New Dictionary(Of String, HashSet(Of Long))

        Private Shared Function Numbers(ByVal purpose As String, ByVal branchID As String) As HashSet(Of Long)
            Dim key As String = purpose & "|" & branchID
            If Not taken.ContainsKey(key) Then taken(key) = New HashSet(Of Long)
            Return taken(key)
        End Function

        Private Shared Function NextFree(ByVal used As HashSet(Of Long)) As Long
            Dim top As Long = 0
            For Each n As Long In used
                If n > top Then top = n
            Next
            Return top + 1
        End Function

        Private Shared Function Answer(ByVal value As Long, ByVal changed As String) As String
            Dim ds As New DataSet
            Dim tb As DataTable = ds.Tables.Add("Table")
            tb.Columns.Add("Value")
            If changed IsNot Nothing Then tb.Columns.Add("Changed")
            Dim row As DataRow = tb.Rows.Add(value.ToString())
            If changed IsNot Nothing Then row("Changed") = changed
            Return ds.GetXml()
        End Function

        ''' <summary>The next free number of the purpose in the branch, not taken.</summary>
        Public Function GetNextValue(ByVal uniqueID As String, ByVal purpose As String, ByVal branchID As String) As String
            SyncLock taken
                Return Answer(NextFree(Numbers(purpose, branchID)), Nothing)
            End SyncLock
        End Function

        ''' <summary>Takes value while it is free (Changed "0"), else the next free number (Changed "1").</summary>
        Public Function SetNextValue(ByVal uniqueID As String, ByVal value As String, ByVal purpose As String, ByVal unused As String, ByVal branchID As String) As String
            SyncLock taken
                Dim used As HashSet(Of Long) = Numbers(purpose, branchID)
                Dim wanted As Long
                If Long.TryParse(value, wanted) AndAlso wanted > 0 AndAlso used.Add(wanted) Then Return Answer(wanted, "0")
                Dim given As Long = NextFree(used)
                used.Add(given)
                Return Answer(given, "1")
            End SyncLock
        End Function
    End Class
End Namespace
