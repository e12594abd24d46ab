' Plays Excel's part for 003 on the Excel stand-in: makes the application and a workbook with Sheet1,
' hands them to OfficeCodeBehind, opens the workbook, puts the word from the command line into A1 and
' follows a link to that cell, prints the rows the code wrote (from row 2, columns 1-5), closes the
' workbook and shuts the code down. The service URL is the appSettings key
' ProductExcel.ProductsWebSrv.Products in ExcelHost.exe.config, else the proxy's default.
Module ExcelHost
    Sub Main(ByVal args() As String)
        Dim app As New Application
        Dim book As New Workbook
        Dim sheet As Worksheet = book.AddSheet("Sheet1")
        Dim code As New ProductExcel.OfficeCodeBehind
        code._Startup(app, book)
        book.RaiseOpen()

        If args.Length > 0 Then sheet.Range("A1").Value = args(0)
        book.FollowHyperlink(sheet, "A1")

        Dim row As Integer = 2
        Do While sheet.Cells(row, 1).Value IsNot Nothing
            Dim values As New List(Of String)
            For column As Integer = 1 To 5
                values.Add(Convert.ToString(sheet.Cells(row, column).Value))
            Next
            Console.WriteLine(String.Join(vbTab, values))
            row += 1
        Loop

        book.Close()
        code._Shutdown()
    End Sub
End Module
