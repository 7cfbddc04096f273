' Stand-ins for Office interop (there is no Office here) and for the WScript.Shell object.
' Plain: only the members the project calls. Excel's Workbooks.Open lists a book's real sheets
' (NPOI); Word and PowerPoint keep what is set in memory and SaveAs writes a copy of the opened file.

Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoFalse = 0
        msoTrue = -1
    End Enum
    Public Enum MsoOrientation
        msoOrientationHorizontal = 1
        msoOrientationVertical = 2
    End Enum
    ''' <summary>Items by name (bookmarks, shapes); a name not yet there is made.</summary>
    Public Class Named(Of T As New)
        Inherits Dictionary(Of String, T)
        ''' <summary>
        ''' A missing name is added and returned here, unlike Word's Bookmarks and PowerPoint's
        ''' Shapes, which raise an error for it.
        ''' </summary>
        Default Public Shadows ReadOnly Property Item(name As String) As T
            Get
                If Not ContainsKey(name) Then Add(name, New T)
                Return MyBase.Item(name)
            End Get
        End Property
    End Class
End Namespace

Namespace Microsoft.Office.Interop.Excel
    Public Class ApplicationClass
        Public ReadOnly Property Workbooks As New Workbooks
        ''' <summary>
        ''' Does nothing here, unlike Excel's Quit, which ends the Excel process.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class
    Public Class Workbooks
        ''' <summary>
        ''' Reads only the sheet names and keeps nothing in Workbooks, unlike Excel, which opens the
        ''' book and adds it to the collection.
        ''' </summary>
        Public Function Open(fileName As String) As Workbook
            Dim names As New List(Of Worksheet)
            Using s = IO.File.OpenRead(fileName.Replace("\", "/"))
                Dim book = NPOI.SS.UserModel.WorkbookFactory.Create(s)
                For i = 0 To book.NumberOfSheets - 1
                    names.Add(New Worksheet With {.Name = book.GetSheetName(i)})
                Next
            End Using
            Return New Workbook With {.Worksheets = names}
        End Function
    End Class
    Public Class Workbook
        Public Property Worksheets As List(Of Worksheet)
        Public Sub Close()
        End Sub
    End Class
    Public Class Worksheet
        Public Property Name As String
    End Class
End Namespace

Namespace Microsoft.Office.Interop.Word
    Public Class Application
        Public ReadOnly Property Documents As New Documents
        Public Sub Quit()
        End Sub
    End Class
    Public Class Documents
        Public Function Open(fileName As String) As Document
            Return New Document With {.FullName = fileName}
        End Function
    End Class
    Public Class Document
        Public Property FullName As String
        Public ReadOnly Property Bookmarks As New Core.Named(Of Bookmark)
        ''' <summary>Writes the document under a new name (here: a copy of the opened file).</summary>
        Public Sub SaveAs2(fileName As String)
            ' Bookmark text set in memory is not in the written file, unlike Word, which saves the
            ' edited document.
            IO.File.Copy(FullName.Replace("\", "/"), fileName.Replace("\", "/"), True)
        End Sub
        Public Sub Close()
        End Sub
    End Class
    Public Class Bookmark
        Public ReadOnly Property Range As New Range
    End Class
    Public Class Range
        Public Property Text As String
    End Class
End Namespace

Namespace Microsoft.Office.Interop.PowerPoint
    Public Enum PpSlideLayout
        ppLayoutTitle = 1
        ppLayoutText = 2
    End Enum
    Public Class Application
        Public ReadOnly Property Presentations As New Presentations
        Public Property Visible As Boolean
        Public ReadOnly Property ActivePresentation As Presentation
            Get
                Return Presentations.Last()
            End Get
        End Property
        Public Sub Quit()
        End Sub
    End Class
    Public Class Presentations
        Inherits List(Of Presentation)
        Public Overloads Function Add(withWindow As Core.MsoTriState) As Presentation
            MyBase.Add(New Presentation)
            Return Last()
        End Function
        Public Function Open(fileName As String) As Presentation
            MyBase.Add(New Presentation With {.FullName = fileName})
            Return Last()
        End Function
    End Class
    Public Class Presentation
        Public Property FullName As String
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property Slides As New Slides
        ''' <summary>Writes the presentation under a new name (here: a copy of the opened file).</summary>
        Public Sub SaveAs(fileName As String)
            IO.File.Copy(FullName.Replace("\", "/"), fileName.Replace("\", "/"), True)
        End Sub
        Public Sub Close()
        End Sub
    End Class
    Public Class PageSetup
        Public Property SlideWidth As Single
        Public Property SlideHeight As Single
        Public Property FirstSlideNumber As Integer
        Public Property SlideOrientation As Core.MsoOrientation
    End Class
    Public Class Slides
        Inherits List(Of Slide)
        Public Shadows Function Add(index As Integer, layout As PpSlideLayout) As Slide
            Insert(index - 1, New Slide With {.Layout = layout})
            Return Item(index - 1)
        End Function
    End Class
    Public Class Slide
        Public Property Layout As PpSlideLayout
        Public ReadOnly Property Shapes As New Core.Named(Of Shape)
    End Class
    Public Class Shape
        Public ReadOnly Property TextFrame As New TextFrame
    End Class
    Public Class TextFrame
        Public ReadOnly Property TextRange As New Word.Range
    End Class
End Namespace

Namespace WScript
    <Runtime.InteropServices.ProgId("WScript.Shell")>
    Public Class Shell
        Public Function CreateShortcut(path As String) As Shortcut
            Return New Shortcut With {.Path = path}
        End Function
    End Class
    ''' <summary>Save writes the shortcut as a small text file at its path.</summary>
    Public Class Shortcut
        Public Property Path As String
        Public Property TargetPath As String
        Public Property IconLocation As String
        Public Property WorkingDirectory As String
        Public Sub Save()
            Dim file = Path.Replace("\", "/")
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
            ' Unlike WScript.Shell, which writes a binary shell link file.
            IO.File.WriteAllLines(file, {"[Shortcut]", "Target=" & TargetPath, "Icon=" & IconLocation, "WorkingDirectory=" & WorkingDirectory})
        End Sub
    End Class
End Namespace
