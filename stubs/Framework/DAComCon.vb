' Stands in for the framework's TTDataAccess.FRW.TTDataAccess.DAComCon: runs a stored procedure on the
' database of the setting ConString and answers every result set.
Imports System.Configuration
Imports System.Data.SqlClient

Namespace TTDataAccess.FRW.TTDataAccess
    Public Class DAComCon
        ''' <summary>The values are bound in order to the procedure's declared parameters.</summary>
        Public Function FuncSPRtnDS(ByVal uniqueID As String, ByVal procedure As String, ByVal values As Collection) As DataSet
            Using cn As New SqlConnection(ConfigurationManager.AppSettings("ConString"))
                cn.Open()
                Dim cmd As New SqlCommand(procedure, cn)
                cmd.CommandType = CommandType.StoredProcedure
                SqlCommandBuilder.DeriveParameters(cmd)
                ' Parameter 0 is @RETURN_VALUE, so value n goes to the nth declared parameter.
                For i As Integer = 1 To cmd.Parameters.Count - 1
                    cmd.Parameters(i).Value = values(i)
                Next
                Dim ds As New DataSet
                Dim da As New SqlDataAdapter(cmd)
                da.Fill(ds)
                Return ds
            End Using
        End Function
    End Class
End Namespace
