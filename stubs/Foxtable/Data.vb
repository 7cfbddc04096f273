' Stand-in for the host's data layer: tables on System.Data, each kept in the project's Data\<name>.xml.
' Columns whose names start with "_" (such as _Identify) are the host's system columns: not listed or shown.
Imports System.Data

Namespace Foxtable

    Public Class DataTableList
        Implements IEnumerable(Of DataTable)
        Friend Items As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(name As String) As DataTable
            Get
                Return Items(name)
            End Get
        End Property
        Friend Sub Load(name As String)
            Items(name) = New DataTable(name)
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of DataTable) Implements IEnumerable(Of DataTable).GetEnumerator
            Return Items.Values.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DataTable
        Public ReadOnly Base As New System.Data.DataTable()
        Public ReadOnly Property Name As String
        Private ReadOnly File As String

        Friend Sub New(name As String)
            Me.Name = name
            File = ProjectPath & "Data/" & name & ".xml"
            Base.ReadXml(File)
            ' An emptied text is stored as Null, however it is written; a value that code sets shows at once in the controls bound to its column.
            AddHandler Base.ColumnChanging, Sub(s, e) If "".Equals(e.ProposedValue) Then e.ProposedValue = DBNull.Value
            AddHandler Base.ColumnChanged, Sub(s, e) Raise("DataColChanged", New DataColEventArgs With {.DataCol = New DataCol(e.Column), .DataRow = New DataRow(e.Row), .NewValue = e.ProposedValue})
            AddHandler Base.ColumnChanged, Sub(s, e) Tables.Where(Function(t) t.DataTable Is Me).SelectMany(Function(t) t.Source.CurrencyManager.Bindings.Cast(Of Binding)).Where(Function(b) b.BindingMemberInfo.BindingField = e.Column.ColumnName).ToList().ForEach(Sub(b) b.ReadValue())
        End Sub

        Friend Sub Raise(name As String, args As Object)
            If TableParts.ContainsKey(Me.Name) Then Run(TableParts(Me.Name), name, Function(t) args)
        End Sub

        Public Function Find(filter As String, Optional sort As String = "", Optional index As Integer = 0) As DataRow
            Dim rows = Base.Select(filter, sort)
            Return If(index < rows.Length, New DataRow(rows(index)), Nothing)
        End Function

        Public Function [Select](filter As String, Optional sort As String = "") As List(Of DataRow)
            Return Base.Select(filter, sort).Select(Function(r) New DataRow(r)).ToList()
        End Function

        ''' <summary>Deletes the rows that match at once in the store.</summary>
        Public Sub DeleteFor(filter As String)
            EndEdits()
            For Each r In Base.Select(filter)
                r.Delete()
            Next
            Save()
        End Sub

        ''' <summary>Ends the edits of the grids that show this table, as the host does before it deletes rows.</summary>
        Friend Sub EndEdits()
            For Each t In Tables.Where(Function(x) x.DataTable Is Me)
                t.Grids.ForEach(Sub(g) g.EndEdit())
                t.Source.EndEdit()
            Next
        End Sub

        Public Sub Save()
            Base.WriteXml(File, XmlWriteMode.WriteSchema)
            Base.AcceptChanges()
        End Sub

        ''' <summary>Reloads the table as it was last saved.</summary>
        Public Sub Load()
            ' Foxtable's Load reloads the rows from the data source, while this stub only rolls
            ' back the in-memory changes, so rows written to the XML file by other means after it
            ' was opened are not read.
            Base.RejectChanges()
        End Sub

        Public ReadOnly Property HasChanges As Boolean
            Get
                Return Base.GetChanges() IsNot Nothing
            End Get
        End Property

        ''' <summary>The distinct, sorted, non-empty values of a column, joined by "|".</summary>
        Public Function GetComboListString(col As String, Optional filter As String = "") As String
            Return String.Join("|", Base.Select(filter).Select(Function(r) r(col).ToString()).Where(Function(v) v <> "").Distinct().OrderBy(Function(v) v))
        End Function

        Public ReadOnly Property DataCols As New DataCols(Me)

        Public ReadOnly Property DataRows As List(Of DataRow)
            Get
                Return [Select]("")
            End Get
        End Property

        Public Function AddNew(Optional count As Integer = 1) As DataRow
            Dim r As System.Data.DataRow = Nothing
            For i = 1 To count
                r = Base.NewRow()
                Base.Rows.Add(r)
            Next
            Return New DataRow(r)
        End Function
    End Class

    Public Class DataRow
        Friend ReadOnly Base As System.Data.DataRow
        Friend Sub New(row As System.Data.DataRow)
            Base = row
        End Sub
        ''' <summary>A null reads as "" in a text column and as Nothing elsewhere; Nothing or "" stores a null.</summary>
        Default Public Property Item(col As Object) As Object
            Get
                Dim v = Base(col)
                If Not IsDBNull(v) Then Return v
                Return If(Base.Table.Columns(col).DataType Is GetType(String), "", Nothing)
            End Get
            Set(value As Object)
                If value Is Nothing Then value = DBNull.Value
                Base(col) = value
            End Set
        End Property
        Public ReadOnly Property DataTable As DataTable
            Get
                Return DataTables(Base.Table.TableName)
            End Get
        End Property
        Public Sub Save()
            ' This writes and accepts the whole table, so every pending change of its other rows
            ' is saved too, whereas Foxtable's DataRow.Save saves only this row.
            DataTable.Save()
        End Sub
    End Class

    Public Class DataCol
        Friend ReadOnly Base As DataColumn
        Friend Sub New(col As DataColumn)
            Base = col
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Base.ColumnName
            End Get
        End Property
        Public ReadOnly Property Caption As String
            Get
                Return Base.Caption
            End Get
        End Property
    End Class

    Public Class DataCols
        Implements IEnumerable(Of DataCol)
        Private ReadOnly Table As DataTable
        Friend Sub New(table As DataTable)
            Me.Table = table
        End Sub
        Public Sub Add(name As String, type As Type)
            Table.Base.Columns.Add(name, type)
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of DataCol) Implements IEnumerable(Of DataCol).GetEnumerator
            Return Table.Base.Columns.Cast(Of DataColumn).Where(Function(c) Not c.ColumnName.StartsWith("_")).Select(Function(c) New DataCol(c)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class TableList
        Implements IEnumerable(Of Table)
        Friend Items As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(name As String) As Table
            Get
                Return Items(name)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of Table).GetEnumerator
            Return Items.Values.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A view of a data table with its own filter and current row, shown by the grids bound to it.
    ''' Rows added through the view stay in it until the filter is set again.</summary>
    Public Class Table
        Public ReadOnly Source As New BindingSource
        Friend Grids As New List(Of DataGridView)
        Private _DataTable As DataTable
        Private _Filter As String = ""
        Private ReadOnly Added As New List(Of String)
        Public Property Cols As New Cols

        Public Sub New(Optional dataTable As DataTable = Nothing)
            If dataTable IsNot Nothing Then Me.DataSource = dataTable
            AddHandler Source.CurrentChanged, Sub() Raise("CurrentChanged", New TableEventArgs)
        End Sub

        Friend Sub Raise(name As String, args As TableEventArgs)
            args.Table = Me
            If _DataTable IsNot Nothing Then _DataTable.Raise(name, args)
        End Sub

        Public Property DataSource As DataTable
            Get
                Return _DataTable
            End Get
            Set(value As DataTable)
                _DataTable = value
                Cols = New Cols
                For Each c In value.Base.Columns.Cast(Of DataColumn).Where(Function(x) Not x.ColumnName.StartsWith("_"))
                    Cols.List.Add(New Col With {.Table = Me, .Name = c.ColumnName, ._Caption = c.Caption})
                Next
                Source.DataSource = New DataView(value.Base)
                Filter = ""
                For Each g In Grids
                    g.DataSource = Nothing
                    g.DataSource = Source
                Next
            End Set
        End Property

        Public ReadOnly Property DataTable As DataTable
            Get
                Return _DataTable
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _DataTable.Name
            End Get
        End Property

        Public Property Filter As String
            Get
                Return _Filter
            End Get
            Set(value As String)
                _Filter = value
                Added.Clear()
                Source.Filter = value
            End Set
        End Property

        Public Property Position As Integer
            Get
                Return Source.Position
            End Get
            Set(value As Integer)
                Source.Position = value
            End Set
        End Property

        Public ReadOnly Property Current As Row
            Get
                Return If(Source.Current Is Nothing, Nothing, New Row(Me, CType(Source.Current, DataRowView).Row))
            End Get
        End Property

        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return Source.List.Cast(Of DataRowView).Select(Function(v) New Row(Me, v.Row)).ToList()
            End Get
        End Property

        ''' <summary>Adds rows at the end, or before the given row.</summary>
        Public Function AddNew(Optional count As Integer = 1, Optional before As System.Data.DataRow = Nothing) As Row
            Dim r As System.Data.DataRow = Nothing
            For i = 1 To count
                r = _DataTable.Base.NewRow()
                _DataTable.Base.Rows.InsertAt(r, If(before Is Nothing, Integer.MaxValue, _DataTable.Base.Rows.IndexOf(before)))
                If _Filter <> "" AndAlso r.Table.Columns.Contains("_Identify") Then
                    Added.Add(r("_Identify"))
                    Source.Filter = "(" & _Filter & ") Or _Identify In (" & String.Join(",", Added) & ")"
                End If
            Next
            Source.Position = Rows.FindIndex(Function(x) x.Base Is r)
            Return Current
        End Function

        Public Function InsertNew() As Row
            Return AddNew(1, Current?.Base)
        End Function

        Public Function Compute(expression As String, Optional filter As String = "") As Object
            Dim both = String.Join(" And ", {Source.Filter, filter}.Where(Function(f) f <> "").Select(Function(f) "(" & f & ")"))
            Return _DataTable.Base.Compute(expression, both)
        End Function

        Public WriteOnly Property AllowEdit As Boolean
            Set(value As Boolean)
                Grids.ForEach(Sub(g) g.ReadOnly = Not value)
            End Set
        End Property

        Public ReadOnly Property ColSel As Integer
            Get
                Dim g = Grids.FirstOrDefault()
                If g Is Nothing OrElse g.CurrentCell Is Nothing Then Return -1
                Return Cols(g.Columns(g.CurrentCell.ColumnIndex).DataPropertyName).Index
            End Get
        End Property

        Public Sub StopRedraw()
            Source.RaiseListChangedEvents = False
        End Sub

        Public Sub ResumeRedraw()
            Source.RaiseListChangedEvents = True
            Source.ResetBindings(False)
        End Sub

        ''' <summary>Shows the columns in the bound grids as the Cols say.</summary>
        Friend Sub ApplyCols()
            For Each g In Grids
                For Each gc As DataGridViewColumn In g.Columns
                    Dim c = Cols.List.FirstOrDefault(Function(x) x.Name = gc.DataPropertyName)
                    gc.Visible = c IsNot Nothing
                    If c Is Nothing Then Continue For
                    gc.Tag = "applying"
                    gc.DisplayIndex = c.Index
                    gc.Width = c._Width
                    gc.HeaderText = c._Caption
                    gc.ReadOnly = Not c._AllowEdit
                    gc.Tag = Nothing
                Next
            Next
        End Sub
    End Class

    Public Class Row
        Friend ReadOnly Table As Table
        Friend ReadOnly Base As System.Data.DataRow
        Friend Sub New(table As Table, row As System.Data.DataRow)
            Me.Table = table
            Base = row
        End Sub
        ''' <summary>By column name, or by the column's place in the view (Cols order).</summary>
        Default Public Property Item(col As Object) As Object
            Get
                Dim r As New DataRow(Base)
                Return r(ColName(col))
            End Get
            Set(value As Object)
                Dim r As New DataRow(Base)
                r(ColName(col)) = value
            End Set
        End Property
        Private Function ColName(col As Object) As String
            Return If(TypeOf col Is String, col, Table.Cols(col).Name)
        End Function
        Public ReadOnly Property Index As Integer
            Get
                Return Table.Rows.FindIndex(Function(x) x.Base Is Base)
            End Get
        End Property
        Public Function Clone() As Row
            Dim copy = Table.AddNew()
            For Each c In Table.Cols
                copy(c.Name) = Me(c.Name)
            Next
            Return copy
        End Function
        Public Sub Delete()
            Table.DataTable.EndEdits()
            Base.Delete()
        End Sub
    End Class

    Public Class Cols
        Implements IEnumerable(Of Col)
        Friend List As New List(Of Col)
        Default Public ReadOnly Property Item(key As Object) As Col
            Get
                If TypeOf key Is String Then Return List.First(Function(c) String.Equals(c.Name, key, StringComparison.OrdinalIgnoreCase))
                Return List(key)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Col) Implements IEnumerable(Of Col).GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Col
        Friend Table As Table
        Friend _Width As Integer = 100
        Friend _Caption As String
        Friend _AllowEdit As Boolean = True
        Public Property Name As String
        ''' <summary>The values offered when a cell of this column is edited, joined by "|".</summary>
        Public Property ComboList As String = ""
        Public ReadOnly Property Index As Integer
            Get
                Return Table.Cols.List.IndexOf(Me)
            End Get
        End Property
        Public Property Width As Integer
            Get
                Return _Width
            End Get
            Set(value As Integer)
                _Width = value
                Table.ApplyCols()
            End Set
        End Property
        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                _Caption = value
                Table.ApplyCols()
            End Set
        End Property
        Public Property AllowEdit As Boolean
            Get
                Return _AllowEdit
            End Get
            Set(value As Boolean)
                _AllowEdit = value
                Table.ApplyCols()
            End Set
        End Property
        Public Sub Move(index As Integer)
            Table.Cols.List.Remove(Me)
            Table.Cols.List.Insert(index, Me)
            Table.ApplyCols()
        End Sub
    End Class

End Namespace
