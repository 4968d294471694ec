' Stands in for the .NET Framework's System.Data.OleDb.OleDbConnection, whose constructor under Mono
' throws "OleDb is not implemented". Compiled into the WELNONO assembly (see src/WELNONO.vbproj), where
' it takes the place of Mono's type; the DAL classes create it in their fields and call none of its members.
Namespace Global.System.Data.OleDb
    Friend Class OleDbConnection
    End Class
End Namespace
