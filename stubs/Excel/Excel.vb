' A plain stand-in for Excel, which can't run here: only the members that the report calls.
' Cells hold values; formatting is kept as values, not drawn. SaveAs writes plain text: each
' sheet's name in brackets, then its cells row by row, tab-separated.

Public Enum XlSortOrder
    xlAscending = 1
End Enum
Public Enum XlYesNoGuess
    xlGuess = 0
End Enum
Public Enum XlSortOrientation
    xlSortColumns = 1
End Enum
Public Enum XlSortDataOption
    xlSortTextAsNumbers = 1
End Enum
Public Enum XlLineStyle
    xlContinuous = 1
End Enum
Public Enum XlColorIndex
    xlAutomatic = -4105
End Enum

Public Class Application
    Public Property Caption As String
    Public ReadOnly Property Workbooks As New Workbooks

    ''' <summary>
    ''' Quit does nothing here, while Excel closes the application.
    ''' </summary>
    Public Sub Quit()
    End Sub
End Class

Public Class Workbooks
    Public Function Add() As Workbook
        ' A new workbook holds no sheets here, unlike Excel, where Workbooks.Add starts one with
        ' at least one blank sheet.
        Return New Workbook
    End Function
End Class

Public Class Workbook
    Public ReadOnly Property Worksheets As New Worksheets

    Public Sub SaveAs(ByVal Filename As String)
        Using oWriter As New IO.StreamWriter(Filename)
            For Each oSheet In Worksheets.Items
                oWriter.WriteLine("[" & oSheet.Name & "]")
                oSheet.Write(oWriter)
            Next
        End Using
    End Sub

    Public Sub Close()
    End Sub
End Class

Public Class Worksheets
    Friend ReadOnly Items As New List(Of Worksheet)

    Public Function Add() As Worksheet
        ' Sheets are appended here, while Excel places a sheet added with no arguments before the
        ' active sheet.
        Items.Add(New Worksheet With {.Name = "Sheet" & (Items.Count + 1)})
        Return Items(Items.Count - 1)
    End Function
End Class

Public Class Worksheet
    Public Property Name As String
    Private ReadOnly mCells As New Dictionary(Of Tuple(Of Integer, Integer), Object)

    Public Property Cells(ByVal row As Integer, ByVal col As Integer) As Object
        Get
            Return New Range(Me, row, col, row, col)
        End Get
        Set(ByVal value As Object)
            Cell(row, col) = value
        End Set
    End Property

    Public Function Range(ByVal cell1 As Range, ByVal cell2 As Range) As Range
        Return New Range(Me, cell1.Row, cell1.Column, cell2.Row, cell2.Column)
    End Function

    ' An empty value leaves the cell blank.
    Friend Property Cell(ByVal row As Integer, ByVal col As Integer) As Object
        Get
            Dim oValue As Object = Nothing
            mCells.TryGetValue(Tuple.Create(row, col), oValue)
            Return oValue
        End Get
        Set(ByVal value As Object)
            If value Is Nothing OrElse value.ToString() = "" Then
                mCells.Remove(Tuple.Create(row, col))
            Else
                mCells(Tuple.Create(row, col)) = value
            End If
        End Set
    End Property

    Friend Sub Write(ByVal oWriter As IO.TextWriter)
        If mCells.Count = 0 Then Return
        For iRow = 1 To mCells.Keys.Max(Function(k) k.Item1)
            Dim iLast = mCells.Keys.Where(Function(k) k.Item1 = iRow).Select(Function(k) k.Item2).DefaultIfEmpty(0).Max()
            oWriter.WriteLine(String.Join(vbTab, Enumerable.Range(1, iLast).Select(Function(c) Convert.ToString(Cell(iRow, c)))))
        Next
    End Sub
End Class

Public Class Font
    Public Property Name As String
    Public Property Size As Object
End Class

Public Class Borders
    Public Property LineStyle As XlLineStyle
    Public Property ColorIndex As XlColorIndex
End Class

Public Class Range
    Private ReadOnly mSheet As Worksheet
    Public ReadOnly Row, Column, LastRow, LastColumn As Integer
    Public ReadOnly Property Font As New Font
    ''' <summary>
    ''' Each Range carries its own Font and Borders, so settings on them reach no cell and are lost
    ''' with the Range, unlike Excel.
    ''' </summary>
    Public ReadOnly Property Borders As New Borders
    Public Property ColumnWidth As Object

    Friend Sub New(ByVal oSheet As Worksheet, ByVal iRow As Integer, ByVal iColumn As Integer, ByVal iLastRow As Integer, ByVal iLastColumn As Integer)
        mSheet = oSheet
        Row = iRow
        Column = iColumn
        LastRow = iLastRow
        LastColumn = iLastColumn
    End Sub

    ' A 2-D array is laid out from the first cell; any other value fills every cell.
    Public WriteOnly Property Value As Object
        Set(ByVal value As Object)
            Dim oArray = TryCast(value, Array)
            For iRow = Row To LastRow
                For iCol = Column To LastColumn
                    If oArray Is Nothing Then
                        mSheet.Cell(iRow, iCol) = value
                    ElseIf iRow - Row < oArray.GetLength(0) AndAlso iCol - Column < oArray.GetLength(1) Then
                        mSheet.Cell(iRow, iCol) = oArray.GetValue(oArray.GetLowerBound(0) + iRow - Row, oArray.GetLowerBound(1) + iCol - Column)
                    End If
                Next
            Next
        End Set
    End Property

    Public ReadOnly Property Columns As Range
        Get
            Return Me
        End Get
    End Property

    ' Widths are not drawn, so there is nothing to fit.
    Public Sub AutoFit()
    End Sub

    ' Sorts the rows ascending on the key columns as Excel does: numbers (and text that reads as
    ' a number) before text, text without regard to case, blanks last. xlGuess finds no header
    ' in rows of the same shape, so every row is sorted.
    Public Sub Sort(ByVal Key1 As Range, Optional ByVal Order1 As XlSortOrder = XlSortOrder.xlAscending,
                    Optional ByVal Key2 As Range = Nothing, Optional ByVal Order2 As XlSortOrder = XlSortOrder.xlAscending,
                    Optional ByVal Key3 As Range = Nothing, Optional ByVal Order3 As XlSortOrder = XlSortOrder.xlAscending,
                    Optional ByVal Header As XlYesNoGuess = XlYesNoGuess.xlGuess, Optional ByVal OrderCustom As Object = Nothing,
                    Optional ByVal MatchCase As Boolean = False,
                    Optional ByVal Orientation As XlSortOrientation = XlSortOrientation.xlSortColumns,
                    Optional ByVal DataOption1 As XlSortDataOption = XlSortDataOption.xlSortTextAsNumbers)
        ' The Order arguments, MatchCase, Orientation and DataOption1 are ignored, so the sort is
        ' always ascending and case-blind, whereas Excel honours them.
        Dim iKeys = {Key1, Key2, Key3}.Where(Function(k) k IsNot Nothing).Select(Function(k) k.Column - Column).ToArray()
        Dim oRows = Enumerable.Range(Row, LastRow - Row + 1).Select(Function(r) Enumerable.Range(Column, LastColumn - Column + 1).Select(Function(c) mSheet.Cell(r, c)).ToArray())
        Dim oSorted = oRows.OrderBy(Function(r) r, Comparer(Of Object()).Create(
            Function(a, b) iKeys.Select(Function(k) CompareValues(a(k), b(k))).FirstOrDefault(Function(c) c <> 0))).ToList()
        For iRow = 0 To oSorted.Count - 1
            For iCol = 0 To LastColumn - Column
                mSheet.Cell(Row + iRow, Column + iCol) = oSorted(iRow)(iCol)
            Next
        Next
    End Sub

    Private Shared Function CompareValues(ByVal oX As Object, ByVal oY As Object) As Integer
        Dim sX = Convert.ToString(oX), sY = Convert.ToString(oY)
        Dim dX, dY As Double
        If sX = "" OrElse sY = "" Then Return (sX = "").CompareTo(sY = "")
        Dim bX = Double.TryParse(sX, dX), bY = Double.TryParse(sY, dY)
        If bX AndAlso bY Then Return dX.CompareTo(dY)
        If bX OrElse bY Then Return bY.CompareTo(bX)
        Return String.Compare(sX, sY, StringComparison.CurrentCultureIgnoreCase)
    End Function
End Class
