' A business layer's part: it adds a branch and a product of its own, then prints what a few calls answer.
Imports System.Configuration
Imports WELNONO
Imports WELNONO.DAL_Deposits
Imports WELNONO.DEPOSITS_DAL

Module Program
    Sub Main()
        Using cn As New SqlConnection(ConfigurationManager.AppSettings("ConString"))
            cn.Open()
            ' Each key is deleted before it is inserted, so running the example again replaces the
            ' branch and the product rather than adding a second copy of either.
            Dim cmd As New SqlCommand("DELETE FROM SAM_tBranchMst WHERE BrID = @br; INSERT INTO SAM_tBranchMst (BrID, BrName) VALUES (@br, @name);" &
                                      "DELETE FROM SAM_tProductMst WHERE PrID = @pr; INSERT INTO SAM_tProductMst (PrID, PrName, IsReceipt, MinAmt) VALUES (@pr, @prName, 'Y', @amt)", cn)
            cmd.Parameters.AddWithValue("@br", "EX01")
            cmd.Parameters.AddWithValue("@name", "Example branch")
            cmd.Parameters.AddWithValue("@pr", "EXFD")
            cmd.Parameters.AddWithValue("@prName", "Example fixed deposit")
            cmd.Parameters.AddWithValue("@amt", 5000D)
            cmd.ExecuteNonQuery()
        End Using

        Dim account As New DAL_DepAcctCreation
        Console.WriteLine("Fn_sSelPrID(EXFD): " & account.Fn_sSelPrID("EX", "EXFD"))
        ' An ID with no product row shows the answer on a miss; the quotes around it make an empty
        ' string visible in the output.
        Console.WriteLine("Fn_sSelPrID(NOSUCH): """ & account.Fn_sSelPrID("EX", "NOSUCH") & """")
        Dim branch As String() = New DAL_DDCTxtFleGen().Fn_sSelBrName("EX", "EX01")
        Console.WriteLine("Fn_sSelBrName(EX01): " & branch(0) & " " & branch(1))
        Dim product As New DAL_ProductEntity
        Dim nextID As String = product.FnGenID("EX", "ACCOUNT", "EX01")
        Console.WriteLine("FnGenID: " & nextID)
        Console.WriteLine("FnSetID(" & nextID & "): " & product.FnSetID("EX", nextID, "ACCOUNT", "EX01"))
        ' Passing the same ID a second time shows how FnSetID answers when it is called again with
        ' that ID.
        Console.WriteLine("FnSetID(" & nextID & ") again: " & product.FnSetID("EX", nextID, "ACCOUNT", "EX01"))
        Console.WriteLine("FnFormatCurr(1234567.5): " & New DAL_DataLayer().FnFormatCurr("1234567.5"))
    End Sub
End Module
