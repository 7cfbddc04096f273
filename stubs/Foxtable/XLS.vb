' Stand-in for the host's XLS books, on NPOI: real .xls (and .xlsx) files are read and written.
' A cell's Value reads as the text Excel shows (TRUE/FALSE for a logical value, "" when empty).
Imports NPOI.SS.UserModel

Namespace Foxtable.XLS

    Public Class Book
        Friend ReadOnly Base As IWorkbook

        ''' <summary>A new book with one sheet.</summary>
        Public Sub New()
            Base = New NPOI.HSSF.UserModel.HSSFWorkbook()
            Base.CreateSheet("Sheet1")
        End Sub

        Public Sub New(fileName As String)
            Using s = IO.File.OpenRead(fileName.Replace("\", "/"))
                Base = WorkbookFactory.Create(s)
            End Using
        End Sub

        Public ReadOnly Property Sheets As New Sheets With {.Book = Me}

        ''' <summary>Writes the book in the format it was made or read in.</summary>
        Public Sub Save(fileName As String)
            Using s = IO.File.Create(fileName.Replace("\", "/"))
                Base.Write(s)
            End Using
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable(Of Sheet)
        Friend Book As Book
        Default Public ReadOnly Property Item(key As Object) As Sheet
            Get
                Dim s = If(TypeOf key Is String, Book.Base.GetSheet(key), Book.Base.GetSheetAt(key))
                If s Is Nothing Then Throw New ArgumentException("No sheet " & key)
                Return New Sheet With {.Base = s}
            End Get
        End Property
        ''' <summary>Adds a sheet after the last one.</summary>
        Public Function Add() As Sheet
            Return New Sheet With {.Base = Book.Base.CreateSheet("Sheet" & (Book.Base.NumberOfSheets + 1))}
        End Function
        Public Function GetEnumerator() As IEnumerator(Of Sheet) Implements IEnumerable(Of Sheet).GetEnumerator
            Return Enumerable.Range(0, Book.Base.NumberOfSheets).Select(Function(i) Item(i)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Sheet
        Friend Base As ISheet

        Public Property Name As String
            Get
                Return Base.SheetName
            End Get
            Set(value As String)
                Base.Workbook.SetSheetName(Base.Workbook.GetSheetIndex(Base), value)
            End Set
        End Property

        Default Public ReadOnly Property Item(row As Integer, col As Integer) As Cell
            Get
                Dim r = If(Base.GetRow(row), Base.CreateRow(row))
                Return New Cell With {.Base = If(r.GetCell(col), r.CreateCell(col))}
            End Get
        End Property

        Public ReadOnly Property Rows As New Counter(Function() Base.LastRowNum + If(Base.PhysicalNumberOfRows > 0, 1, 0))
        Public ReadOnly Property Cols As New Counter(Function() Enumerable.Range(0, Base.LastRowNum + 1).Select(Function(r) If(Base.GetRow(r)?.LastCellNum, 0)).DefaultIfEmpty().Max())
    End Class

    Public Class Counter
        Private ReadOnly Count_ As Func(Of Integer)
        Public Sub New(count As Func(Of Integer))
            Count_ = count
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Math.Max(0, Count_())
            End Get
        End Property
    End Class

    Public Class Cell
        Friend Base As ICell
        Public Property Value As Object
            Get
                Return New DataFormatter().FormatCellValue(Base)
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    Base.SetCellType(CellType.Blank)
                ElseIf TypeOf value Is Boolean Then
                    Base.SetCellValue(CBool(value))
                ElseIf IsNumeric(value) AndAlso Not TypeOf value Is String Then
                    Base.SetCellValue(CDbl(value))
                ElseIf TypeOf value Is Date Then
                    Base.SetCellValue(CDate(value))
                Else
                    Base.SetCellValue(CStr(value))
                End If
            End Set
        End Property
    End Class

End Namespace
