' A short use of the library: the session, the server's date and a saved grid layout.
Module Program
    Sub Main()
        CommonDAL.gCompId = 1
        CommonDAL.gYearId = 1
        CommonDAL.gLogId = 1
        Console.WriteLine("Server date: " & Common.GetServerDate().ToString("yyyy-MM-dd HH:mm:ss"))

        Dim layouts As New Util_LayoutDAL("frmItemList", "GridView", CommonDAL.Get_gLogId())
        Using ms As New MemoryStream(Text.Encoding.UTF8.GetBytes("<Layout Columns=""Item,Qty,Rate"" />"))
            layouts.SaveLayout("My layout", CommonDAL.Get_gLogId(), False, True, ms, False, 0)
        End Using
        For Each row As DataRow In layouts.GetLayouts().Tables(0).Rows
            Console.WriteLine("Layout: " & row("LayoutName").ToString() & " (default " & row("DefaultLayout").ToString() & ")")
        Next
    End Sub
End Module
