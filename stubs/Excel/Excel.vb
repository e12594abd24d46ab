' A plain stand-in for Excel (no COM): only the members 003's OfficeCodeBehind calls, cells holding
' their values in memory, and the calls with which a host plays Excel's part (RaiseOpen, Close,
' FollowHyperlink, AddSheet, AddOLEObject).

Public Class Application
End Class

Public Class Workbook
    Private ReadOnly _sheets As New Dictionary(Of String, Worksheet)

    Public Event Open()
    Public Event BeforeClose(ByRef Cancel As Boolean)
    Public Event SheetFollowHyperlink(ByVal Sh As Object, ByVal Target As Hyperlink)

    Public Property ActiveSheet As Worksheet

    Public ReadOnly Property Sheets(ByVal name As String) As Worksheet
        Get
            Return _sheets(name)
        End Get
    End Property

    ''' <summary>Adds a sheet; the first one becomes the active sheet.</summary>
    Public Function AddSheet(ByVal name As String) As Worksheet
        Dim sheet As New Worksheet
        _sheets.Add(name, sheet)
        If ActiveSheet Is Nothing Then ActiveSheet = sheet
        Return sheet
    End Function

    Public Sub RaiseOpen()
        RaiseEvent Open()
    End Sub

    ''' <summary>Raises BeforeClose; True when the handlers left the close not cancelled.</summary>
    Public Function Close() As Boolean
        Dim cancel As Boolean = False
        RaiseEvent BeforeClose(cancel)
        Return Not cancel
    End Function

    ''' <summary>Follows a link to a cell of the sheet, as a click on it in Excel would.</summary>
    Public Sub FollowHyperlink(ByVal sheet As Worksheet, ByVal subAddress As String)
        RaiseEvent SheetFollowHyperlink(sheet, New Hyperlink With {.SubAddress = subAddress})
    End Sub
End Class

Public Class Worksheet
    Private ReadOnly _cells As New Dictionary(Of String, Range)
    Private ReadOnly _objects As New Dictionary(Of String, OLEObject)

    ''' <summary>Throws when the sheet has no object of that name.</summary>
    Public ReadOnly Property OLEObjects(ByVal name As String) As OLEObject
        Get
            Return _objects(name)
        End Get
    End Property

    Public Sub AddOLEObject(ByVal name As String, ByVal control As Object)
        _objects.Add(name, New OLEObject(control))
    End Sub

    Public ReadOnly Property Cells(ByVal row As Integer, ByVal column As Integer) As Range
        Get
            Dim key As String = row & "," & column
            If Not _cells.ContainsKey(key) Then _cells.Add(key, New Range)
            Return _cells(key)
        End Get
    End Property

    ''' <summary>One cell in A1 form, e.g. "B3" or "$B$3".</summary>
    Public ReadOnly Property Range(ByVal address As String) As Range
        Get
            Dim m = System.Text.RegularExpressions.Regex.Match(address.Replace("$", "").ToUpper(), "^([A-Z]+)([0-9]+)$")
            If Not m.Success Then Throw New ArgumentException("Not a cell address: " & address)
            Dim column As Integer = 0
            For Each c As Char In m.Groups(1).Value
                column = column * 26 + (AscW(c) - AscW("A"c) + 1)
            Next
            Return Cells(CInt(m.Groups(2).Value), column)
        End Get
    End Property
End Class

Public Class Range
    Public Property Value As Object
End Class

Public Class OLEObject
    Private ReadOnly _object As Object

    Public Sub New(ByVal control As Object)
        _object = control
    End Sub

    Public ReadOnly Property [Object] As Object
        Get
            Return _object
        End Get
    End Property
End Class

Public Class Hyperlink
    Public Property SubAddress As String
End Class
