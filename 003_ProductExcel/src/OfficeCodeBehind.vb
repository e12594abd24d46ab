' Excel workbook code that holds the host Application and Workbook, finds embedded OLE controls by
' name and, when a hyperlink on a sheet is followed, refills that sheet with product rows from the
' SOAP proxy. _Startup must run before FindControl or any event handler, since they read
' ThisWorkbook; _Shutdown drops both references.
Imports excel = Microsoft.Office.Interop.Excel

Public Class OfficeCodeBehind
    Friend WithEvents ThisWorkbook As excel.Workbook
    Friend WithEvents ThisApplication As excel.Application

    ''' <summary>
    ''' Casts the host's late-bound objects; assigning the WithEvents fields attaches the Handles
    ''' routines below to this workbook.
    ''' </summary>
    Sub _Startup(ByVal application As Object, ByVal workbook As Object)
        ThisApplication = CType(application, excel.Application)
        ThisWorkbook = CType(workbook, excel.Workbook)
    End Sub

    Sub _Shutdown()
        ThisApplication = Nothing
        ThisWorkbook = Nothing
    End Sub

    Function FindControl(ByVal name As String) As Object
        Return FindControl(name, ThisWorkbook.ActiveSheet())
    End Function

    ''' <summary>
    ''' Any failure, such as no OLE object of that name on the sheet, is swallowed and yields
    ''' Nothing, so callers must test for Nothing.
    ''' </summary>
    Function FindControl(ByVal name As String, ByVal sheet As excel.Worksheet) As Object
        Try
            Dim oleRef As excel.OLEObject = sheet.OLEObjects(name)
            Return oleRef.Object
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private Sub ThisWorkbook_Open() Handles ThisWorkbook.Open
        Dim sheet1 As excel.Worksheet = ThisWorkbook.Sheets("Sheet1")
    End Sub

    Public Function GetProducts() As System.Data.DataSet
        Dim srv As New ProductsWebSrv.Products

        Return srv.GetProducts()
    End Function

    Private Sub ThisWorkbook_BeforeClose(ByRef Cancel As Boolean) Handles ThisWorkbook.BeforeClose
        Cancel = False
    End Sub

    Private Sub ThisWorkbook_SheetFollowHyperlink(ByVal Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Hyperlink) Handles ThisWorkbook.SheetFollowHyperlink
        Dim s As excel.Worksheet = CType(Sh, excel.Worksheet)

        Dim srv As New ProductsWebSrv.Products
        ' The hyperlink's sub-address names a cell on the same sheet, and that cell's text becomes
        ' the search term.
        Dim st As String = CType(s.Range(Target.SubAddress).Value, String)

        Dim ds As DataSet
        ' In VB an empty cell gives Nothing, which compares equal to "", so a blank cell fetches
        ' the full list instead of running a name search.
        If st <> "" Then
            ds = srv.GetProductsByName(st)
        Else
            ds = srv.GetProducts()
        End If

        ' Rows are written from row 2 in the order the service returns them, columns 1 to 5; rows
        ' left below them from an earlier, longer list are emptied.
        Dim row As Integer = 2

        For Each dr As DataRow In ds.Tables("products").Rows
            s.Cells(row, 1).Value = dr("productid")
            s.Cells(row, 2).Value = dr("productname")
            s.Cells(row, 3).Value = dr("price")
            s.Cells(row, 4).Value = dr("comment")
            s.Cells(row, 5).Value = dr("lastupdate")
            row = row + 1
        Next
        ' Clearing stops at the first row whose column 1 is empty, so a gap in column 1 leaves
        ' older rows below the gap untouched.
        Do Until IsNothing(s.Cells(row, 1).Value)
            For col As Integer = 1 To 5
                s.Cells(row, col).Value = Nothing
            Next
            row = row + 1
        Loop
    End Sub
End Class
