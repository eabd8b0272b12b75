' Stand-in for Excel's interop assembly (Microsoft.Office.Interop.Excel): Excel is a whole
' program that cannot be had here, so this hands the workbook work to ClosedXML. Only the
' members that the program calls are here. It shows no window.
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application")> Public Class Application
        Friend ReadOnly OpenBooks As New List(Of Workbook)
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public Event WorkbookBeforeClose(Wb As Workbook, ByRef Cancel As Boolean)

        Friend Sub OnWorkbookBeforeClose(wb As Workbook, ByRef cancel As Boolean)
            RaiseEvent WorkbookBeforeClose(wb, cancel)
        End Sub

        ' Closes every open workbook without saving it.
        Public Sub Quit()
            For Each wb In OpenBooks.ToArray()
                wb.Discard()
            Next
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly app As Application

        Friend Sub New(owner As Application)
            app = owner
        End Sub

        ' Formula cells keep the results stored at the last save until computed again; computed
        ' once here, they then follow the cells that they read, as in Excel.
        Public Function Open(path As String) As Workbook
            Dim xl As New XLWorkbook(path)
            xl.RecalculateAllFormulas()
            Dim wb As New Workbook(app, xl)
            app.OpenBooks.Add(wb)
            Return wb
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly app As Application
        Private book As XLWorkbook

        Friend Sub New(owner As Application, xl As XLWorkbook)
            app = owner
            book = xl
        End Sub

        Public Function Worksheets(name As String) As Worksheet
            Return New Worksheet(book.Worksheet(name))
        End Function

        Public Sub Save()
            book.Save()
        End Sub

        ' The application hears of the close first, and a handler that sets Cancel keeps it open.
        Public Sub Close()
            Dim cancel As Boolean
            app.OnWorkbookBeforeClose(Me, cancel)
            If Not cancel Then Discard()
        End Sub

        Friend Sub Discard()
            app.OpenBooks.Remove(Me)
            If book IsNot Nothing Then book.Dispose()
            book = Nothing
        End Sub
    End Class

    Public Class Worksheet
        Friend Shared Active As Worksheet
        Friend ReadOnly Sheet As IXLWorksheet

        Friend Sub New(xl As IXLWorksheet)
            Sheet = xl
        End Sub

        Public Function Cells(row As Integer, col As Integer) As Range
            Return New Range(Sheet.Range(row, col, row, col))
        End Function

        ' Each corner is an address such as "A1" or a one-cell Range.
        Public Function Range(cell1 As Object, cell2 As Object) As Range
            Return New Range(Sheet.Range(Corner(cell1), Corner(cell2)))
        End Function

        Private Function Corner(cell As Object) As IXLAddress
            If TypeOf cell Is Range Then Return CType(cell, Range).Cells.RangeAddress.FirstAddress
            Return Sheet.Cell(CStr(cell)).Address
        End Function

        Public Sub [Select]()
            Active = Me
        End Sub
    End Class

    Public Class Range
        Friend ReadOnly Cells As IXLRange

        Friend Sub New(xl As IXLRange)
            Cells = xl
        End Sub

        ' As Excel gives it: Nothing for an empty cell, a Double, a String, and an Integer error code
        ' for a cell that holds an error. A formula gives what it computes.
        Public Property Value As Object
            Get
                Dim v As XLCellValue = Cells.FirstCell().Value
                Select Case v.Type
                    Case XLDataType.Blank : Return Nothing
                    Case XLDataType.Number : Return v.GetNumber()
                    Case XLDataType.Text : Return v.GetText()
                    Case XLDataType.Error : Return CInt(v.GetError())
                    Case Else : Return v.ToString()
                End Select
            End Get
            Set(value As Object)
                For Each cell In Cells.Cells()
                    If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
                        cell.Clear(XLClearOptions.Contents)
                    ElseIf TypeOf value Is String Then
                        cell.Value = CStr(value)
                    Else
                        cell.Value = CDbl(value)
                    End If
                Next
            End Set
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Dim a = Cells.RangeAddress
                Return New Range(Cells.Worksheet.Range(1, a.FirstAddress.ColumnNumber, XLHelper.MaxRowNumber, a.LastAddress.ColumnNumber))
            End Get
        End Property

        Public Sub AutoFit()
            Dim a = Cells.RangeAddress
            Cells.Worksheet.Columns(a.FirstAddress.ColumnNumber, a.LastAddress.ColumnNumber).AdjustToContents()
        End Sub

        Public Sub Copy(destination As Range)
            Cells.CopyTo(destination.Cells)
        End Sub

        Public Sub ClearContents()
            Cells.Clear(XLClearOptions.Contents)
        End Sub
    End Class

    ' Excel's global object: its cells are those of the active sheet.
    Public Class [Global]
        Public Function Cells(row As Integer, col As Integer) As Range
            Return Worksheet.Active.Cells(row, col)
        End Function
    End Class

End Namespace
