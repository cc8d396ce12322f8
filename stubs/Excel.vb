' Stand-in for Microsoft.Office.Interop.Excel, which these machines lack. It holds only the members
' that Bank Reconciliation and its host call, and does their work on a ClosedXML workbook.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel
Imports XRange = Microsoft.Office.Interop.Excel.Range
Imports OpenXml = DocumentFormat.OpenXml

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlDirection
        xlUp = -4162
    End Enum
    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum
    Public Enum XlSortOrder
        xlAscending = 1
        xlDescending = 2
    End Enum
    Public Enum XlSortDataOption
        xlSortNormal = 0
    End Enum
    Public Enum XlSortOn
        xlSortOnValues = 0
    End Enum
    Public Enum XlYesNoGuess
        xlGuess = 0
        xlYes = 1
        xlNo = 2
    End Enum
    Public Enum XlSortOrientation
        xlSortColumns = 1
    End Enum
    Public Enum XlSortMethod
        xlPinYin = 1
    End Enum
    Public Enum XlPasteType
        xlPasteValues = -4163
    End Enum
    Public Enum XlPasteSpecialOperation
        xlPasteSpecialOperationNone = -4142
    End Enum
    Public Enum XlAutoFilterOperator
        xlAnd = 1
    End Enum
    Public Enum XlTextParsingType
        xlDelimited = 1
    End Enum
    Public Enum XlTextQualifier
        xlTextQualifierDoubleQuote = 1
    End Enum
    Public Enum XlHAlign
        xlHAlignCenter = -4108
    End Enum
    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
    End Enum
    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Class Application
        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxColumns As Integer = 16384
        Friend Clipboard As Range
        Friend ActiveWorkbook As Workbook
        ''' <summary>
        ''' The screen, calculation, event, alert, separator and visibility settings are only stored
        ''' here and change nothing; in Excel, turning off ScreenUpdating or automatic calculation,
        ''' events or DisplayAlerts changes how the host behaves.
        ''' </summary>
        Public Property ScreenUpdating As Boolean = True
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        Public Property EnableEvents As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property UseSystemSeparators As Boolean = True
        Public Property Visible As Boolean = True
        Public ReadOnly Property WorksheetFunction As New WorksheetFunction
        Public ReadOnly Property Workbooks As New Workbooks(Me)

        ''' <summary>Setting False (or anything) ends copy mode, as in Excel.</summary>
        Public WriteOnly Property CutCopyMode As Object
            Set(value As Object)
                Clipboard = Nothing
            End Set
        End Property

        Private ReadOnly Property Sheet As Worksheet
            Get
                Return ActiveWorkbook.ActiveSheet
            End Get
        End Property
        Public ReadOnly Property ActiveCell As Range
            Get
                Return Sheet.ActiveCell
            End Get
        End Property
        Public ReadOnly Property Selection As Object
            Get
                Return Sheet.Selected
            End Get
        End Property
        Public ReadOnly Property Cells As Range
            Get
                Return Sheet.Cells
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Return Sheet.Rows
            End Get
        End Property
        Public ReadOnly Property Columns As Range
            Get
                Return Sheet.Columns()
            End Get
        End Property
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Return Sheet.Range(Cell1, Cell2)
        End Function
    End Class

    Public Class Workbooks
        Private ReadOnly App As Application
        Friend Sub New(app As Application)
            Me.App = app
        End Sub
        Public Function Open(Filename As String) As Workbook
            App.ActiveWorkbook = New Workbook(App, Filename)
            Return App.ActiveWorkbook
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Xl As XLWorkbook
        Private ReadOnly Path As String
        Private ReadOnly Wrappers As New Dictionary(Of IXLWorksheet, Worksheet)
        Private _active As IXLWorksheet
        Public ReadOnly Property Application As Application
        Public ReadOnly Property Worksheets As Sheets

        Friend Sub New(app As Application, path As String)
            Application = app
            Me.Path = path
            ' Excel reads a patternFill that leaves patternType out (as openpyxl writes the default fill) as
            ' none. ClosedXML keeps the styles part it loaded and can't save such a fill, so none is written in.
            Dim bytes = IO.File.ReadAllBytes(path)
            Dim data As New IO.MemoryStream()
            data.Write(bytes, 0, bytes.Length)
            Using doc = OpenXml.Packaging.SpreadsheetDocument.Open(data, True)
                Dim styles = doc.WorkbookPart.WorkbookStylesPart
                If styles IsNot Nothing Then
                    For Each fill In styles.Stylesheet.Descendants(Of OpenXml.Spreadsheet.PatternFill)().Where(Function(f) f.PatternType Is Nothing)
                        fill.PatternType = OpenXml.Spreadsheet.PatternValues.None
                    Next
                End If
            End Using
            Xl = New XLWorkbook(data)
            Worksheets = New Sheets(Me)
            _active = If(Xl.Worksheets.FirstOrDefault(Function(w) w.TabActive), Xl.Worksheets.First())
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                If Not Xl.Worksheets.Any(Function(w) w Is _active) Then _active = Xl.Worksheets.First()
                Return Wrap(_active)
            End Get
        End Property
        Friend Sub SetActive(sheet As Worksheet)
            _active = sheet.Xl
        End Sub
        Friend Function Wrap(ws As IXLWorksheet) As Worksheet
            If Not Wrappers.ContainsKey(ws) Then Wrappers(ws) = New Worksheet(Me, ws)
            Return Wrappers(ws)
        End Function

        Public Sub Activate()
            Application.ActiveWorkbook = Me
        End Sub
        Public Sub Save()
            For Each ws In Xl.Worksheets
                ws.TabActive = ws Is _active
                ws.TabSelected = ws Is _active
            Next
            Xl.SaveAs(Path)
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly Book As Workbook
        Friend Sub New(book As Workbook)
            Me.Book = book
        End Sub
        Public ReadOnly Property Application As Application
            Get
                Return Book.Application
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return Book.Xl.Worksheets.Count
            End Get
        End Property
        ''' <summary>A sheet by its 1-based position or by its name, late-bound as in Excel.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Dim ws As IXLWorksheet = Nothing
                    ' An unknown sheet name raises an ArgumentException here, whereas Excel raises
                    ' a COMException.
                    If Not Book.Xl.Worksheets.TryGetWorksheet(CStr(Index), ws) Then Throw New ArgumentException("Subscript out of range: " & CStr(Index))
                    Return Book.Wrap(ws)
                End If
                Return Book.Wrap(Book.Xl.Worksheets.Worksheet(CInt(Index)))
            End Get
        End Property
        Public Function Add(Optional After As Object = Nothing) As Object
            Dim n = Count + 1
            While Book.Xl.Worksheets.Contains("Sheet" & n)
                n += 1
            End While
            ' Without After, the new sheet goes first in the workbook, whereas Excel inserts it
            ' before the active sheet.
            Dim sheet = Book.Wrap(Book.Xl.Worksheets.Add("Sheet" & n, If(After Is Nothing, 1, CType(After, Worksheet).Xl.Position + 1)))
            sheet.Activate()
            Return sheet
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly Xl As IXLWorksheet
        Friend Selected As XRange
        Friend FilterRange As XRange
        Friend ReadOnly FilterHidden As New List(Of Integer)
        Public ReadOnly Property Sort As Sort

        Friend Sub New(book As Workbook, ws As IXLWorksheet)
            Me.Book = book
            Xl = ws
            Sort = New Sort(Me)
            Selected = New XRange(Me, 1, 1, 1, 1)
        End Sub

        Public Property Name As String
            Get
                Return Xl.Name
            End Get
            Set(value As String)
                Xl.Name = value
            End Set
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return Book.Application
            End Get
        End Property

        Public Sub Activate()
            Book.SetActive(Me)
        End Sub
        Public Sub [Select]()
            Activate()
        End Sub

        ''' <summary>A range by address ("A1", "A1:I1", "J:J") or by its corner cells. Setting it sets
        ''' the range's value, as Excel's late-bound default member does.</summary>
        Default Public Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Object
            Get
                If TypeOf Cell1 Is String Then Return Parse(CStr(Cell1))
                Dim a As XRange = Cell1, b As XRange = If(Cell2, Cell1)
                Return New XRange(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
            End Get
            Set(value As Object)
                CType(Range(Cell1, Cell2), XRange).Value = value
            End Set
        End Property
        Public ReadOnly Property Cells As XRange
            Get
                Return New XRange(Me, 1, 1, Application.MaxRows, Application.MaxColumns)
            End Get
        End Property
        Public ReadOnly Property Rows As XRange
            Get
                Return New XRange(Me, 1, 1, Application.MaxRows, Application.MaxColumns, XRange.RowsKind)
            End Get
        End Property
        Public ReadOnly Property Columns(Optional Index As Object = Nothing) As XRange
            Get
                If Index Is Nothing Then Return New XRange(Me, 1, 1, Application.MaxRows, Application.MaxColumns, XRange.ColumnsKind)
                Dim parts = CStr(Index).Split(":"c)
                Dim r = New XRange(Me, 1, XRange.ColumnNumber(parts(0)), Application.MaxRows, XRange.ColumnNumber(parts(parts.Length - 1)), XRange.ColumnsKind)
                Return r
            End Get
        End Property

        Private Function Parse(address As String) As XRange
            Dim parts = address.Split(":"c)
            Dim a = Regex.Match(parts(0), "^([A-Z]*)(\d*)$", RegexOptions.IgnoreCase)
            Dim b = Regex.Match(parts(parts.Length - 1), "^([A-Z]*)(\d*)$", RegexOptions.IgnoreCase)
            If a.Groups(2).Value = "" Then Return Columns(address)
            Return New XRange(Me, CInt(a.Groups(2).Value), XRange.ColumnNumber(a.Groups(1).Value), CInt(b.Groups(2).Value), XRange.ColumnNumber(b.Groups(1).Value))
        End Function

        Friend ReadOnly Property ActiveCell As XRange
            Get
                Return New XRange(Me, Selected.R1, Selected.C1, Selected.R1, Selected.C1)
            End Get
        End Property

        ''' <summary>Pastes what was copied at the selection (or at Destination).</summary>
        Public Sub Paste(Optional Destination As Object = Nothing)
            CType(If(Destination, Selected), XRange).PasteFrom(Application.Clipboard, False)
        End Sub

        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim n = 2
            While Book.Xl.Worksheets.Contains(Name & " (" & n & ")")
                n += 1
            End While
            Dim copia = Xl.CopyTo(Name & " (" & n & ")", TargetPosition(Before, After, False))
            Book.Wrap(copia).Activate()
        End Sub
        Public Sub Move(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Xl.Position = TargetPosition(Before, After, True)
        End Sub
        Private Function TargetPosition(Before As Object, After As Object, moving As Boolean) As Integer
            ' With neither Before nor After, other is Nothing and this throws, whereas Excel
            ' copies or moves the sheet into a new workbook.
            Dim other As Worksheet = If(After, Before)
            Dim position = other.Xl.Position + If(After IsNot Nothing, 1, 0)
            If moving AndAlso Xl.Position < position Then position -= 1
            Return position
        End Function
        Public Sub Delete()
            Dim wasActive = Book.ActiveSheet Is Me
            Xl.Delete()
            If wasActive Then Book.ActiveSheet.Activate()
        End Sub

        Public ReadOnly Property DrawingObjects As DrawingObjects
            Get
                Return New DrawingObjects(Me)
            End Get
        End Property

        ''' <summary>True while the sheet has an AutoFilter; setting False removes it and shows every row it hid.</summary>
        Public Property AutoFilterMode As Boolean
            Get
                Return FilterRange IsNot Nothing OrElse Xl.AutoFilter.IsEnabled
            End Get
            Set(value As Boolean)
                If value Then Return
                For Each r In FilterHidden
                    Xl.Row(r).Unhide()
                Next
                FilterHidden.Clear()
                FilterRange = Nothing
                If Xl.AutoFilter.IsEnabled Then
                    For Each row In Xl.AutoFilter.Range.Rows()
                        row.WorksheetRow().Unhide()
                    Next
                    Xl.AutoFilter.Clear()
                    Xl.SetAutoFilter(False)
                End If
            End Set
        End Property

        Friend Function LastRow() As Integer
            Dim used = Xl.LastRowUsed(XLCellsUsedOptions.All)
            Return If(used Is Nothing, 0, used.RowNumber())
        End Function
        Friend Function LastColumn() As Integer
            Dim used = Xl.LastColumnUsed(XLCellsUsedOptions.All)
            Return If(used Is Nothing, 0, used.ColumnNumber())
        End Function
    End Class

    Public Class DrawingObjects
        Private ReadOnly Sheet As Worksheet
        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
        End Sub
        Public Sub Delete()
            ' Only pictures are removed here; Excel's DrawingObjects.Delete also removes shapes,
            ' charts and text boxes.
            For Each name In Sheet.Xl.Pictures.Select(Function(p) p.Name).ToList()
                Sheet.Xl.Pictures.Delete(name)
            Next
        End Sub
    End Class

    Public Class Range
        Friend Const CellsKind As Integer = 0, RowsKind As Integer = 1, ColumnsKind As Integer = 2
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly R1, C1, R2, C2, Kind As Integer

        Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional kind As Integer = CellsKind)
            Me.Sheet = sheet
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2 : Me.Kind = kind
        End Sub

        Friend Shared Function ColumnNumber(letters As String) As Integer
            Dim n = 0
            For Each ch In letters.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - 64)
            Next
            Return n
        End Function

        Private ReadOnly Property Xl As IXLWorksheet
            Get
                Return Sheet.Xl
            End Get
        End Property
        Private ReadOnly Property WholeColumns As Boolean
            Get
                Return R1 = 1 AndAlso R2 = Application.MaxRows
            End Get
        End Property
        Private ReadOnly Property WholeRows As Boolean
            Get
                Return C1 = 1 AndAlso C2 = Application.MaxColumns
            End Get
        End Property
        ''' <summary>The last row and column of this range that hold anything; ranges reaching the
        ''' sheet's edges work on the used cells only.</summary>
        Private ReadOnly Property LastRow As Integer
            Get
                Return If(WholeColumns, Math.Min(R2, Sheet.LastRow()), R2)
            End Get
        End Property
        Private ReadOnly Property LastColumn As Integer
            Get
                Return If(WholeRows, Math.Min(C2, Sheet.LastColumn()), C2)
            End Get
        End Property
        Private Iterator Function Each_() As IEnumerable(Of IXLCell)
            For r = R1 To LastRow
                For c = C1 To LastColumn
                    Yield Xl.Cell(r, c)
                Next
            Next
        End Function
        Private Function Style() As IXLStyle
            If WholeColumns AndAlso WholeRows Then Return Xl.Style
            If WholeColumns Then Return Xl.Columns(C1, C2).Style
            If WholeRows Then Return Xl.Rows(R1, R2).Style
            Return Xl.Range(R1, C1, R2, C2).Style
        End Function
        Private ReadOnly Property First As IXLCell
            Get
                Return Xl.Cell(R1, C1)
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Sheet.Application
            End Get
        End Property
        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property
        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                If Kind = RowsKind Then Return R2 - R1 + 1
                If Kind = ColumnsKind Then Return C2 - C1 + 1
                Return (R2 - R1 + 1) * (C2 - C1 + 1)
            End Get
        End Property

        ''' <summary>The cell at (row, column) counted from this range's corner; setting it sets its value.</summary>
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Dim r = R1 + CInt(RowIndex) - 1
                Dim c = C1 + CInt(If(ColumnIndex, 1)) - 1
                Return New Range(Sheet, r, c, r, c)
            End Get
            Set(value As Object)
                CType(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        Public ReadOnly Property Offset(Optional RowOffset As Integer = 0, Optional ColumnOffset As Integer = 0) As Range
            Get
                Return New Range(Sheet, R1 + RowOffset, C1 + ColumnOffset, R2 + RowOffset, C2 + ColumnOffset)
            End Get
        End Property
        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Sheet, R1, 1, R2, Application.MaxColumns, RowsKind)
            End Get
        End Property
        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, C1, Application.MaxRows, C2, ColumnsKind)
            End Get
        End Property

        ''' <summary>From the sheet's last row: the last filled row of the column, or 1.</summary>
        Public ReadOnly Property [End](Direction As XlDirection) As Range
            Get
                ' Direction is ignored, and every call acts as xlUp. From a row other than the
                ' sheet's last, this gives the nearest used cell above. Excel instead stops at the
                ' edge of a run of filled cells.
                Dim above = Xl.Column(C1).CellsUsed().Select(Function(c) c.Address.RowNumber).Where(Function(r) r < R1 OrElse R1 = Application.MaxRows).DefaultIfEmpty(1).Max()
                Return New Range(Sheet, above, C1, above, C1)
            End Get
        End Property

        Public Property Value As Object
            Get
                ' For a range of more than one cell, this gives the first cell's value, whereas
                ' Excel returns a two-dimensional array of all the values.
                Return Read(First)
            End Get
            Set(value As Object)
                For Each cell In Each_()
                    Write(cell, value)
                Next
            End Set
        End Property
        Public WriteOnly Property Formula As Object
            Set(value As Object)
                Me.Value = value
            End Set
        End Property
        Public WriteOnly Property FormulaR1C1 As Object
            Set(value As Object)
                Me.Value = value
            End Set
        End Property

        ''' <summary>A cell's value as Excel hands it over: Nothing when empty, a Double, Date, Boolean
        ''' or String, formulas evaluated.</summary>
        Friend Shared Function Read(cell As IXLCell) As Object
            If Not cell.HasFormula AndAlso cell.IsEmpty() Then Return Nothing
            Dim v As Object
            Try
                v = cell.Value
            Catch ex As Exception
                ' Any failure to evaluate reads as the text "#VALUE!", whereas Excel hands an
                ' error cell back as an integer code for its own kind of error.
                Return "#VALUE!"
            End Try
            If TypeOf v Is TimeSpan Then Return CType(v, TimeSpan).TotalDays
            If IsNumeric(v) AndAlso Not TypeOf v Is String Then Return CDbl(v)
            Return v
        End Function

        Friend Shared Sub Write(cell As IXLCell, value As Object)
            If value Is Nothing Then
                cell.Clear(XLClearOptions.Contents)
            ElseIf TypeOf value Is String AndAlso CStr(value).Length > 1 AndAlso CStr(value).StartsWith("=") Then
                Dim f = CStr(value).Substring(1)
                If Regex.IsMatch(f, "\bR(\[-?\d+\]|\d+)?C(\[-?\d+\]|\d+)?\b") Then cell.FormulaR1C1 = f Else cell.FormulaA1 = f
            ElseIf TypeOf value Is String Then
                cell.SetValue(CStr(value))
            ElseIf TypeOf value Is Date Then
                cell.SetValue(CDate(value))
            ElseIf TypeOf value Is Boolean Then
                cell.SetValue(CBool(value))
            Else
                cell.SetValue(CDbl(value))
            End If
        End Sub

        '''<summary>Selects the range; its top left cell becomes the active cell. The project activates
        ''' single cells only, where Activate is the same.</summary>
        Public Sub [Select]()
            Sheet.Selected = Me
        End Sub
        Public Sub Activate()
            [Select]()
        End Sub

        Public Sub Copy(Optional Destination As Object = Nothing)
            Application.Clipboard = Me
            If Destination IsNot Nothing Then CType(Destination, Range).PasteFrom(Me, False)
        End Sub
        Public Sub PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteValues, Optional Operation As Object = Nothing, Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing)
            ' The paste type, operation, skip-blanks and transpose arguments are ignored, and
            ' every call pastes values only, whereas Excel honours them.
            PasteFrom(Application.Clipboard, True)
        End Sub

        ''' <summary>The rows a copy takes: under an AutoFilter, the visible ones only.</summary>
        Private Function CopiedRows() As List(Of Integer)
            Return Enumerable.Range(R1, Math.Max(0, LastRow - R1 + 1)).Where(Function(r) Sheet.FilterRange Is Nothing OrElse Not Sheet.FilterHidden.Contains(r)).ToList()
        End Function

        ''' <summary>Writes the copied cells here: one copied cell fills the whole range, a block lands
        ''' at its top left corner. Values (and formats, unless values only) are taken first, so a
        ''' range may be pasted onto itself.</summary>
        Friend Sub PasteFrom(source As Range, valuesOnly As Boolean)
            Dim rows = source.CopiedRows()
            Dim block = Snapshot(source.Sheet, rows, source.C1, source.LastColumn, valuesOnly)
            If rows.Count = 1 AndAlso source.C1 = source.LastColumn Then
                For Each cell In Each_()
                    block.WriteTo(0, 0, cell)
                Next
            Else
                For k = 0 To rows.Count - 1
                    For c = 0 To source.LastColumn - source.C1
                        block.WriteTo(k, c, Xl.Cell(R1 + k, C1 + c))
                    Next
                Next
            End If
        End Sub

        Friend Shared Function Snapshot(sheet As Worksheet, rows As IList(Of Integer), c1 As Integer, c2 As Integer, valuesOnly As Boolean) As Block
            Dim block As New Block(valuesOnly)
            For k = 0 To rows.Count - 1
                For c = c1 To c2
                    block.Take(k, c - c1, sheet.Xl.Cell(rows(k), c))
                Next
            Next
            Return block
        End Function

        Public Sub Clear()
            If LastRow >= R1 AndAlso LastColumn >= C1 Then Xl.Range(R1, C1, LastRow, LastColumn).Clear()
        End Sub

        ''' <summary>Deletes whole columns or rows, shifting what follows.</summary>
        Public Sub Delete()
            ' A range that is neither whole rows nor whole columns deletes its whole rows here.
            ' Excel deletes only those cells and shifts the rest up or left.
            If Kind = ColumnsKind OrElse (WholeColumns AndAlso Kind <> RowsKind) Then
                Xl.Columns(C1, C2).Delete()
            Else
                Xl.Rows(R1, R2).Delete()
            End If
        End Sub

        Public Property Hidden As Boolean
            Get
                Return If(Kind = ColumnsKind, Xl.Column(C1).IsHidden, Xl.Row(R1).IsHidden)
            End Get
            Set(value As Boolean)
                If Kind = ColumnsKind Then
                    For c = C1 To Math.Min(C2, Math.Max(C1, Sheet.LastColumn()))
                        If value Then Xl.Column(c).Hide() Else Xl.Column(c).Unhide()
                    Next
                Else
                    ' Rows past the sheet's last used row are left as they are (only R1 is touched
                    ' when the range starts beyond it), whereas Excel hides or shows every row of
                    ' the range. The same holds for columns above.
                    For r = R1 To Math.Min(R2, Math.Max(R1, Sheet.LastRow()))
                        If value Then Xl.Row(r).Hide() Else Xl.Row(r).Unhide()
                    Next
                End If
            End Set
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Me)
            End Get
        End Property
        Friend Sub DeleteHyperlinks()
            For Each cell In Each_().Where(Function(x) x.HasHyperlink).ToList()
                Xl.Hyperlinks.Delete(cell.Address)
            Next
        End Sub

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Style(), First)
            End Get
        End Property
        Public ReadOnly Property Font As Font
            Get
                Return New Font(Style(), First)
            End Get
        End Property
        Public ReadOnly Property Borders(Index As XlBordersIndex) As Border
            Get
                Return New Border(Me, Index)
            End Get
        End Property
        Friend Sub SetBorder(index As XlBordersIndex)
            Select Case index
                Case XlBordersIndex.xlEdgeLeft : Xl.Range(R1, C1, R2, C1).Style.Border.LeftBorder = XLBorderStyleValues.Thin
                Case XlBordersIndex.xlEdgeRight : Xl.Range(R1, C2, R2, C2).Style.Border.RightBorder = XLBorderStyleValues.Thin
                Case XlBordersIndex.xlEdgeTop : Xl.Range(R1, C1, R1, C2).Style.Border.TopBorder = XLBorderStyleValues.Thin
                Case XlBordersIndex.xlEdgeBottom : Xl.Range(R2, C1, R2, C2).Style.Border.BottomBorder = XLBorderStyleValues.Thin
                Case XlBordersIndex.xlInsideVertical
                    If C2 > C1 Then Xl.Range(R1, C1, R2, C2 - 1).Style.Border.RightBorder = XLBorderStyleValues.Thin
            End Select
        End Sub

        Public Property NumberFormat As Object
            Get
                Return First.Style.NumberFormat.Format
            End Get
            Set(value As Object)
                Style().NumberFormat.Format = CStr(value)
            End Set
        End Property
        Public WriteOnly Property HorizontalAlignment As Object
            Set(value As Object)
                ' Any alignment other than centre becomes General here, whereas Excel applies
                ' left, right and the other alignments as given.
                Style().Alignment.Horizontal = If(CInt(value) = XlHAlign.xlHAlignCenter, XLAlignmentHorizontalValues.Center, XLAlignmentHorizontalValues.General)
            End Set
        End Property
        Public WriteOnly Property ColumnWidth As Object
            Set(value As Object)
                For c = C1 To C2
                    Xl.Column(c).Width = CDbl(value)
                Next
            End Set
        End Property

        ''' <summary>With a field and a criterion, hides the rows below the header whose field does not
        ''' meet it ("=" keeps the blank ones); with a field alone, shows them again; with neither,
        ''' removes the filter.</summary>
        Public Function AutoFilter(Optional Field As Object = Nothing, Optional Criteria1 As Object = Nothing, Optional [Operator] As XlAutoFilterOperator = XlAutoFilterOperator.xlAnd) As Object
            ' With no arguments, the filter is always removed, whereas Excel's AutoFilter with no
            ' arguments turns the filter on when it is off. No filter is recorded in the saved
            ' file; only rows are hidden.
            If Field Is Nothing Then
                Sheet.AutoFilterMode = False
                Return True
            End If
            For Each r In Sheet.FilterHidden
                Xl.Row(r).Unhide()
            Next
            Sheet.FilterHidden.Clear()
            Sheet.FilterRange = Me
            If Criteria1 Is Nothing Then Return True
            Dim wanted = CStr(Criteria1)
            If wanted.StartsWith("=") Then wanted = wanted.Substring(1)
            For r = R1 + 1 To LastRow
                ' The criterion is compared with the cell's value as plain text. Operators such as
                ' ">" and wildcards are not understood, whereas Excel understands them and matches
                ' against the displayed, formatted text.
                If Not String.Equals(If(CStr(Read(Xl.Cell(r, C1 + CInt(Field) - 1))), ""), wanted, StringComparison.OrdinalIgnoreCase) Then
                    Xl.Row(r).Hide()
                    Sheet.FilterHidden.Add(r)
                End If
            Next
            Return True
        End Function

        ''' <summary>Splits the text cells of this column at tabs into the columns from Destination on,
        ''' turning text that reads as a number or a date into one ("100-" into -100).</summary>
        Public Function TextToColumns(Optional Destination As Object = Nothing, Optional DataType As XlTextParsingType = XlTextParsingType.xlDelimited, Optional TextQualifier As XlTextQualifier = XlTextQualifier.xlTextQualifierDoubleQuote, Optional ConsecutiveDelimiter As Object = Nothing, Optional Tab As Object = Nothing, Optional Semicolon As Object = Nothing, Optional Comma As Object = Nothing, Optional Space As Object = Nothing, Optional Other As Object = Nothing, Optional OtherChar As Object = Nothing, Optional FieldInfo As Object = Nothing, Optional DecimalSeparator As Object = Nothing, Optional ThousandsSeparator As Object = Nothing, Optional TrailingMinusNumbers As Object = Nothing) As Object
            Dim target As Range = If(Destination, Me)
            For r = R1 To LastRow
                Dim text = TryCast(Read(Xl.Cell(r, C1)), String)
                If text Is Nothing Then Continue For
                ' Only tabs split the text. Semicolon, Comma, Space, Other, ConsecutiveDelimiter,
                ' TextQualifier, FieldInfo and the separator arguments are ignored, and numbers
                ' are read by the current culture, whereas Excel honours all of them.
                Dim parts = If(CBool(If(Tab, False)), text.Split(ControlChars.Tab), {text})
                For k = 0 To parts.Length - 1
                    Write(Xl.Cell(target.R1 + r - R1, target.C1 + k), Reading(parts(k), CBool(If(TrailingMinusNumbers, False))))
                Next
            Next
            Return True
        End Function
        Private Shared Function Reading(text As String, trailingMinus As Boolean) As Object
            Dim t = text.Trim()
            If t = "" Then Return Nothing
            Dim sign = 1.0
            If trailingMinus AndAlso t.Length > 1 AndAlso t.EndsWith("-") Then
                sign = -1.0 : t = t.Substring(0, t.Length - 1)
            End If
            Dim n As Double
            If Double.TryParse(t, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, n) Then Return sign * n
            Dim d As Date
            If sign > 0 AndAlso Regex.IsMatch(t, "\d") AndAlso Date.TryParse(t, CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return d
            Return text
        End Function
    End Class

    ''' <summary>Cells taken from a sheet: values (or formulas in R1C1 form) and, unless only values
    ''' are wanted, their formats, kept on a scratch sheet of their own.</summary>
    Friend Class Block
        Private ReadOnly ValuesOnly As Boolean
        Private ReadOnly Contents As New Dictionary(Of Long, Object)
        Private ReadOnly Formats As IXLWorksheet = New XLWorkbook().AddWorksheet("Formats")
        Friend Sub New(valuesOnly As Boolean)
            Me.ValuesOnly = valuesOnly
        End Sub
        Friend Sub Take(row As Integer, column As Integer, cell As IXLCell)
            Contents(CLng(row) << 16 Or column) = If(cell.HasFormula AndAlso Not ValuesOnly, "=" & cell.FormulaR1C1, Range.Read(cell))
            If Not ValuesOnly Then Formats.Cell(row + 1, column + 1).Style = cell.Style
        End Sub
        Friend Sub WriteTo(row As Integer, column As Integer, cell As IXLCell)
            Range.Write(cell, Contents(CLng(row) << 16 Or column))
            If Not ValuesOnly Then cell.Style = Formats.Cell(row + 1, column + 1).Style
        End Sub
    End Class

    Public Class Hyperlinks
        Private ReadOnly Owner As Range
        Friend Sub New(owner As Range)
            Me.Owner = owner
        End Sub
        Public Sub Delete()
            Owner.DeleteHyperlinks()
        End Sub
    End Class

    Public Class Interior
        Private ReadOnly Style As IXLStyle
        Private ReadOnly First As IXLCell
        Friend Sub New(style As IXLStyle, first As IXLCell)
            Me.Style = style
            Me.First = first
        End Sub
        ''' <summary>Excel's colour number: red + green * 256 + blue * 65536.</summary>
        Public WriteOnly Property Color As Object
            Set(value As Object)
                Dim v = CInt(value)
                Style.Fill.BackgroundColor = XLColor.FromArgb(v And 255, (v >> 8) And 255, (v >> 16) And 255)
            End Set
        End Property
        ''' <summary>An index into Excel's palette of 56 colours.</summary>
        Public Property ColorIndex As Object
            Get
                Dim c = First.Style.Fill.BackgroundColor
                ' A fill given by RGB or by a theme colour reads as no fill here, whereas Excel
                ' reports the nearest palette entry.
                Return If(c.ColorType = XLColorType.Indexed, c.Indexed, -4142)
            End Get
            Set(value As Object)
                Style.Fill.BackgroundColor = XLColor.FromIndex(CInt(value))
            End Set
        End Property
    End Class

    Public Class Font
        Private ReadOnly Style As IXLStyle
        Private ReadOnly First As IXLCell
        Friend Sub New(style As IXLStyle, first As IXLCell)
            Me.Style = style
            Me.First = first
        End Sub
        Public WriteOnly Property Size As Object
            Set(value As Object)
                Style.Font.FontSize = CDbl(value)
            End Set
        End Property
        Public WriteOnly Property Name As Object
            Set(value As Object)
                Style.Font.FontName = CStr(value)
            End Set
        End Property
        Public Property Bold As Object
            Get
                ' Only the first cell is read, whereas Excel returns Null when the cells of the
                ' range differ. NumberFormat above reads its first cell the same way.
                Return First.Style.Font.Bold
            End Get
            Set(value As Object)
                Style.Font.Bold = CBool(value)
            End Set
        End Property
    End Class

    Public Class Border
        Private ReadOnly Owner As Range
        Private ReadOnly Index As XlBordersIndex
        Friend Sub New(owner As Range, index As XlBordersIndex)
            Me.Owner = owner
            Me.Index = index
        End Sub
        Public WriteOnly Property LineStyle As Object
            Set(value As Object)
                ' Any value, xlNone among them, draws a thin line, whereas Excel removes the
                ' border for xlNone and otherwise uses the given style.
                Owner.SetBorder(Index)
            End Set
        End Property
    End Class

    Public Class Sort
        Private ReadOnly Sheet As Worksheet
        Private Target As Range
        Public ReadOnly Property SortFields As New SortFields
        Public Property Header As XlYesNoGuess
        Public Property MatchCase As Boolean
        Public Property Orientation As XlSortOrientation
        Public Property SortMethod As XlSortMethod
        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
        End Sub
        Public Sub SetRange(Rng As Range)
            Target = Rng
        End Sub

        ''' <summary>Sorts the rows of the range by the fields in the order added: numbers (dates among
        ''' them) before text, text without case, blanks last either way, ties kept in order.</summary>
        Public Sub Apply()
            ' xlGuess is taken as no header, whereas Excel guesses from the first row. MatchCase,
            ' Orientation and SortMethod are stored but not used.
            Dim first = Target.R1 + If(Header = XlYesNoGuess.xlYes, 1, 0)
            Dim last = Math.Min(Target.R2, Sheet.LastRow())
            If last <= first Then Return
            Dim c2 = Math.Min(Target.C2, Sheet.LastColumn())
            Dim rows = Enumerable.Range(first, last - first + 1).ToList()
            Dim keys = rows.ToDictionary(Function(r) r, Function(r) SortFields.Items.Select(Function(f) Range.Read(Sheet.Xl.Cell(r, f.Column))).ToArray())
            Dim ordered = rows.OrderBy(Function(r) r, New RowComparer(keys, SortFields.Items)).ToList()
            Dim block = Range.Snapshot(Sheet, ordered, Target.C1, c2, False)
            For k = 0 To ordered.Count - 1
                If ordered(k) = rows(k) Then Continue For
                For c = Target.C1 To c2
                    block.WriteTo(k, c - Target.C1, Sheet.Xl.Cell(rows(k), c))
                Next
            Next
        End Sub

        Private Class RowComparer
            Implements IComparer(Of Integer)
            Private ReadOnly Keys As Dictionary(Of Integer, Object())
            Private ReadOnly Fields As List(Of SortField)
            Friend Sub New(keys As Dictionary(Of Integer, Object()), fields As List(Of SortField))
                Me.Keys = keys
                Me.Fields = fields
            End Sub
            Public Function Compare(a As Integer, b As Integer) As Integer Implements IComparer(Of Integer).Compare
                For k = 0 To Fields.Count - 1
                    Dim x = Keys(a)(k), y = Keys(b)(k)
                    Dim blankX = x Is Nothing OrElse Equals(x, ""), blankY = y Is Nothing OrElse Equals(y, "")
                    If blankX OrElse blankY Then
                        If blankX <> blankY Then Return If(blankX, 1, -1)
                        Continue For
                    End If
                    Dim result = Rank(x, y)
                    If result <> 0 Then Return If(Fields(k).Descending, -result, result)
                Next
                Return 0
            End Function
            Private Shared Function Rank(x As Object, y As Object) As Integer
                Dim nx As Object = If(TypeOf x Is Date, CDate(x).ToOADate(), x), ny As Object = If(TypeOf y Is Date, CDate(y).ToOADate(), y)
                ' Booleans are compared as text among the strings, whereas Excel sorts logical
                ' values after all text. Text is compared in ordinal order without case, not by
                ' Excel's collation.
                Dim numX = TypeOf nx Is Double, numY = TypeOf ny Is Double
                If numX AndAlso numY Then Return CDbl(nx).CompareTo(CDbl(ny))
                If numX <> numY Then Return If(numX, -1, 1)
                Return String.Compare(CStr(x), CStr(y), StringComparison.OrdinalIgnoreCase)
            End Function
        End Class
    End Class

    Friend Class SortField
        Friend Column As Integer
        Friend Descending As Boolean
    End Class

    Public Class SortFields
        Friend ReadOnly Items As New List(Of SortField)
        Public Sub Clear()
            Items.Clear()
        End Sub
        Public Sub Add(Key As Range, Optional SortOn As Object = Nothing, Optional Order As Object = Nothing, Optional CustomOrder As Object = Nothing, Optional DataOption As Object = Nothing)
            ' Only the key's first column and the order are kept. SortOn, CustomOrder and
            ' DataOption are ignored, whereas Excel honours a custom list.
            Items.Add(New SortField With {.Column = Key.C1, .Descending = Order IsNot Nothing AndAlso CInt(Order) = XlSortOrder.xlDescending})
        End Sub
    End Class

    ''' <summary>The worksheet functions the project calls, with Excel's rules.</summary>
    Public Class WorksheetFunction
        Private ReadOnly Random As New Random()

        Private Shared Iterator Function Values(args As IEnumerable(Of Object)) As IEnumerable(Of Object)
            For Each a In args
                If TypeOf a Is Range Then
                    For Each cell In Cells(CType(a, Range))
                        Yield Range.Read(cell)
                    Next
                Else
                    Yield a
                End If
            Next
        End Function
        Private Shared Function Cells(r As Range) As List(Of IXLCell)
            Dim last = If(r.R2 = Application.MaxRows, Math.Min(r.R2, r.Sheet.LastRow()), r.R2)
            Dim lastC = If(r.C2 = Application.MaxColumns, Math.Min(r.C2, r.Sheet.LastColumn()), r.C2)
            Dim list As New List(Of IXLCell)
            For row = r.R1 To last
                For c = r.C1 To lastC
                    list.Add(r.Sheet.Xl.Cell(row, c))
                Next
            Next
            Return list
        End Function
        Private Shared Function Number(v As Object) As Double?
            If TypeOf v Is Date Then Return CDate(v).ToOADate()
            If TypeOf v Is Double OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal OrElse TypeOf v Is Short Then Return CDbl(v)
            Return Nothing
        End Function
        ''' <summary>A criterion matches equal values, text without case; "" matches blank cells.</summary>
        Private Shared Function Matches(value As Object, criterion As Object) As Boolean
            ' Only equality is tested. A criterion such as ">5" or "ab*" is compared literally,
            ' and the text "5" does not match the number 5. Excel applies operators and wildcards,
            ' and counts 5 for "5".
            If criterion Is Nothing OrElse Equals(criterion, "") Then Return value Is Nothing OrElse Equals(value, "")
            If value Is Nothing Then Return False
            Dim a = Number(value), b = Number(criterion)
            If b.HasValue Then Return a.HasValue AndAlso a.Value = b.Value
            Return Not a.HasValue AndAlso String.Equals(CStr(value), CStr(criterion), StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function Max(ParamArray Args() As Object) As Double
            Dim numbers = Values(Args).Select(Function(v) Number(v)).Where(Function(n) n.HasValue).Select(Function(n) n.Value).ToList()
            Return If(numbers.Count = 0, 0, numbers.Max())
        End Function
        Public Function Round(Arg1 As Double, Arg2 As Double) As Double
            ' A negative number of digits makes Math.Round throw, whereas Excel's ROUND rounds to
            ' tens, hundreds and so on.
            Return Math.Round(Arg1, CInt(Arg2), MidpointRounding.AwayFromZero)
        End Function
        Public Function RandBetween(Arg1 As Object, Arg2 As Object) As Double
            Return Random.Next(CInt(Arg1), CInt(Arg2) + 1)
        End Function
        Public Function CountA(ParamArray Args() As Object) As Double
            Return Values(Args).Count(Function(v) v IsNot Nothing)
        End Function
        Public Function CountIf(Arg1 As Range, Arg2 As Object) As Double
            Return CountIfs(Arg1, Arg2)
        End Function
        ''' <summary>Counts the positions where every range meets its criterion.</summary>
        Public Function CountIfs(ParamArray Args() As Object) As Double
            Dim ranges = Enumerable.Range(0, Args.Length \ 2).Select(Function(k) Cells(CType(Args(2 * k), Range))).ToList()
            Return Enumerable.Range(0, ranges(0).Count).Count(Function(p) Enumerable.Range(0, ranges.Count).All(Function(k) Matches(Range.Read(ranges(k)(p)), Args(2 * k + 1))))
        End Function
        Public Function SumIf(Arg1 As Range, Arg2 As Object, Optional Arg3 As Object = Nothing) As Double
            Dim tested = Cells(Arg1), summed = Cells(If(Arg3, Arg1))
            Dim total = 0.0
            For p = 0 To tested.Count - 1
                If Matches(Range.Read(tested(p)), Arg2) Then total += If(Number(Range.Read(summed(p))), 0.0)
            Next
            Return total
        End Function
        Public Function IsText(Arg1 As Object) As Boolean
            Return TypeOf Values({Arg1}).FirstOrDefault() Is String
        End Function
        Public Function IsError(Arg1 As Object) As Boolean
            Dim v = Values({Arg1}).FirstOrDefault()
            ' A cell that merely holds text such as "#N/A" counts as an error here, whereas
            ' Excel's ISERROR gives False for text.
            Return TypeOf v Is String AndAlso Regex.IsMatch(CStr(v), "^#(N/A|VALUE!|REF!|DIV/0!|NUM!|NAME\?|NULL!)$")
        End Function
    End Class

End Namespace
