Imports System.Configuration

''' <summary>Test data: parameterized statements on the database of the setting ConString.</summary>
Public Module Db
    Public ReadOnly Property ConString As String
        Get
            Return ConfigurationManager.AppSettings("ConString")
        End Get
    End Property

    ''' <summary>Runs sql with the values bound as @p0, @p1, ...; answers the affected rows.</summary>
    Public Function Exec(ByVal sql As String, ByVal ParamArray values As Object()) As Integer
        Using cn As New SqlConnection(ConString)
            cn.Open()
            Dim cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function Values(ByVal ParamArray items As Object()) As Collection
        Values = New Collection
        For Each item As Object In items
            Values.Add(item)
        Next
    End Function
End Module
