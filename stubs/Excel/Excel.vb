' Stand-in for Microsoft Excel's object model (Microsoft.Office.Interop.Excel and the COM server
' "Excel.Application"). The plug-in creates the Application and reaches everything else late-bound.
' Workbooks are real .xlsx files, read and written through ClosedXML.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application")>
    Public Class Application

        Public ReadOnly Property Workbooks As New Workbooks()

        ''' <summary>
        ''' There is no Excel window here: the flag is kept for callers that read it back.
        ''' </summary>
        Public Property Visible As Boolean

        ''' <summary>
        ''' The sheets of the active workbook, the one opened or added last that is still open.
        ''' </summary>
        Public ReadOnly Property Sheets As Sheets
            Get
                If Workbooks.Books.Count = 0 Then Throw New InvalidOperationException("No workbook is open.")
                Return Workbooks.Books(Workbooks.Books.Count - 1).Sheets
            End Get
        End Property

        ''' <summary>
        ''' Closes every workbook without saving.
        ''' </summary>
        Public Sub Quit()
            While Workbooks.Books.Count > 0
                Workbooks.Books(0).Close(False)
            End While
        End Sub

    End Class

    Public Class Workbooks
        Friend ReadOnly Books As New List(Of Workbook)

        ''' <summary>
        ''' A new workbook with the three sheets Sheet1 to Sheet3 (Excel's classic default; the
        ''' plug-in writes to the second sheet of a new workbook without adding one). A template
        ''' path gives a new, unnamed copy of that file.
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim book As XLWorkbook
            If TypeOf Template Is String Then
                book = Load(CStr(Template))
            Else
                book = New XLWorkbook()
                For i = 1 To 3
                    book.Worksheets.Add("Sheet" & i)
                Next
            End If
            Return Track(New Workbook(Me, book, Nothing, False))
        End Function

        ''' <summary>
        ''' Reads an .xlsx (or .xlsm) file. ReadOnly forbids Save but not SaveAs, as in Excel.
        ''' </summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Boolean = False) As Workbook
            Dim fullName = Path.GetFullPath(Filename)
            Return Track(New Workbook(Me, Load(fullName), fullName, [ReadOnly]))
        End Function

        Private Function Track(book As Workbook) As Workbook
            Books.Add(book)
            Return book
        End Function

        Private Shared Function Load(fileName As String) As XLWorkbook
            ' Shared access, so a file that another program holds open can still be read.
            Using file As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                Return New XLWorkbook(file)
            End Using
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly owner As Workbooks
        Private ReadOnly isReadOnly As Boolean
        Private fileName As String
        Friend ReadOnly Book As XLWorkbook
        Friend ActiveSheet As IXLWorksheet

        Friend Sub New(owner As Workbooks, book As XLWorkbook, fileName As String, isReadOnly As Boolean)
            Me.owner = owner
            Me.Book = book
            Me.fileName = fileName
            Me.isReadOnly = isReadOnly
            ActiveSheet = If(book.Worksheets.FirstOrDefault(Function(ws) ws.TabActive), book.Worksheet(1))
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        ''' <summary>
        ''' Writes the workbook to the file it was opened from or last saved as. A workbook that
        ''' never had a file goes to the Documents folder under its default name, as Excel does.
        ''' </summary>
        Public Sub Save()
            If isReadOnly Then Throw New IOException("The workbook was opened read-only: " & fileName)
            If fileName Is Nothing Then
                fileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Book1.xlsx")
            End If
            Write()
        End Sub

        Public Sub SaveAs(Filename As String)
            Me.fileName = Path.GetFullPath(Filename)
            Write()
        End Sub

        Private Sub Write()
            ' The file opens on the sheet that is active here.
            For Each ws In Book.Worksheets
                ws.TabSelected = ws Is ActiveSheet
                ws.TabActive = ws Is ActiveSheet
            Next
            Book.SaveAs(fileName)
        End Sub

        ''' <summary>
        ''' Saves first only when SaveChanges is True; otherwise changes since the last save are lost.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If Sheets.IsGiven(SaveChanges) AndAlso CBool(SaveChanges) Then Save()
            owner.Books.Remove(Me)
            Book.Dispose()
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly owner As Workbook

        Friend Sub New(owner As Workbook)
            Me.owner = owner
        End Sub

        ''' <summary>
        ''' A sheet by its 1-based position or by its name (any case).
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Dim found As IXLWorksheet = Nothing
                If TypeOf Index Is String Then
                    owner.Book.Worksheets.TryGetWorksheet(CStr(Index), found)
                Else
                    Dim position = CInt(Index)
                    If position >= 1 AndAlso position <= Count Then found = owner.Book.Worksheet(position)
                End If
                If found Is Nothing Then Throw New ArgumentOutOfRangeException(NameOf(Index), Index, "No such sheet.")
                Return New Worksheet(found)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return owner.Book.Worksheets.Count
            End Get
        End Property

        ''' <summary>
        ''' Adds Count new sheets (one when omitted), each in front of Before, behind After, or, with
        ''' both omitted, in front of the active sheet. Each new sheet becomes the active one, and
        ''' the last is returned.
        ''' </summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing) As Worksheet
            Dim position As Integer
            If IsGiven(Before) Then
                position = CType(Before, Worksheet).Sheet.Position
            ElseIf IsGiven(After) Then
                position = CType(After, Worksheet).Sheet.Position + 1
            Else
                position = owner.ActiveSheet.Position
            End If

            Dim number = Me.Count
            For i = 1 To If(IsGiven(Count), CInt(Count), 1)
                Do
                    number += 1
                Loop While owner.Book.Worksheets.Contains("Sheet" & number)
                owner.ActiveSheet = owner.Book.Worksheets.Add("Sheet" & number, position)
            Next
            Return New Worksheet(owner.ActiveSheet)
        End Function

        Friend Shared Function IsGiven(argument As Object) As Boolean
            Return argument IsNot Nothing AndAlso Not TypeOf argument Is System.Reflection.Missing
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        ''' <summary>
        ''' All cells, counted from A1: Cells(row, column) is one cell, and Cells(row, column) = value
        ''' writes it.
        ''' </summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, 1, 1)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A cell. Item counts rows and columns from this cell, as Excel's Range.Item does.
    ''' </summary>
    Public Class Range
        Private ReadOnly sheet As IXLWorksheet
        Private ReadOnly row As Integer
        Private ReadOnly column As Integer

        Friend Sub New(sheet As IXLWorksheet, row As Integer, column As Integer)
            Me.sheet = sheet
            Me.row = row
            Me.column = column
        End Sub

        Default Public Property Item(RowIndex As Object, ColumnIndex As Object) As Object
            Get
                Return New Range(sheet, row + CInt(RowIndex) - 1, column + CInt(ColumnIndex) - 1)
            End Get
            Set(value As Object)
                CType(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing for an empty cell, Double for a number, String for text, Boolean, Date, or the
        ''' error text (#N/A, ...). A formula gives its result.
        ''' </summary>
        Public Property Value As Object
            Get
                Dim content = sheet.Cell(row, column).Value
                Select Case content.Type
                    Case XLDataType.Blank : Return Nothing
                    Case XLDataType.Number : Return content.GetNumber()
                    Case XLDataType.Text : Return content.GetText()
                    Case XLDataType.Boolean : Return content.GetBoolean()
                    Case XLDataType.DateTime : Return content.GetDateTime()
                    Case XLDataType.TimeSpan : Return content.GetUnifiedNumber()
                    Case Else : Return content.ToString(CultureInfo.InvariantCulture)
                End Select
            End Get
            Set(value As Object)
                ' Numbers of any type are stored as Double and Nothing empties the cell. Text is
                ' taken as Excel takes typed text: a number is stored as a number, and a leading
                ' apostrophe keeps the rest as text.
                Dim text = TryCast(value, String)
                Dim number As Double
                If text IsNot Nothing AndAlso text.StartsWith("'") Then
                    value = text.Substring(1)
                ElseIf text IsNot Nothing AndAlso Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, number) Then
                    value = number
                End If
                sheet.Cell(row, column).Value = XLCellValue.FromObject(value, CultureInfo.CurrentCulture)
            End Set
        End Property
    End Class

End Namespace
