' Stand-in for the commercial C1.Win.C1FlexGrid grid, which no package registry serves. It is
' built on WinForms' DataGridView so the user sees a real grid, with only the members mainform
' calls. As in the real grid, row 0 is the header row and column 0 the fixed column, so data
' row n is Rows(n), data column k is Cols(k + 1) and Rows.Count counts the header row.
Namespace C1.Win.C1FlexGrid

    Public Enum AllowDraggingEnum
        None
        Columns
        Rows
        Both
    End Enum

    Public Enum CheckEnum
        None
        Checked
        Unchecked
    End Enum

    Public Class CellStyle
        Public Name As String
        Public Format As String

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    ' Styles by name. The designer's definition of the built-in styles (fonts, colours) is not
    ' drawn by this stand-in, so it is not kept.
    Public Class CellStyleCollection
        Private m_objStyles As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal definition As String)
        End Sub

        ' Gives the style of that name, made when it is not there yet.
        Public Function Add(ByVal name As String) As CellStyle
            If Not m_objStyles.ContainsKey(name) Then m_objStyles.Add(name, New CellStyle(name))
            Return m_objStyles(name)
        End Function
    End Class

    Public Class Column
        Private m_objGrid As C1FlexGrid
        Private m_objColumn As DataGridViewColumn

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal column As DataGridViewColumn)
            m_objGrid = grid
            m_objColumn = column
        End Sub

        Public WriteOnly Property Visible() As Boolean
            Set(ByVal Value As Boolean)
                m_objColumn.Visible = Value
            End Set
        End Property

        Public WriteOnly Property AllowEditing() As Boolean
            Set(ByVal Value As Boolean)
                m_objColumn.ReadOnly = Not Value
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal row As Integer) As Object
            Get
                Return m_objGrid.Rows(row)(m_objColumn.Index)
            End Get
        End Property
    End Class

    ' The grid's columns; Move puts a column at another index, and later indexes follow it.
    Public Class ColumnCollection
        Private m_objGrid As C1FlexGrid

        Friend Sub New(ByVal grid As C1FlexGrid)
            m_objGrid = grid
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                Return New Column(m_objGrid, m_objGrid.Columns(index))
            End Get
        End Property

        Public Sub Move(ByVal indexFrom As Integer, ByVal indexTo As Integer)
            Dim objColumn As DataGridViewColumn = m_objGrid.Columns(indexFrom)
            Dim objValues As New List(Of Object)
            For intRow As Integer = 1 To m_objGrid.Rows.Count - 1
                objValues.Add(m_objGrid.Rows(intRow)(indexFrom))
            Next
            m_objGrid.Columns.Remove(objColumn)
            m_objGrid.Columns.Insert(indexTo, objColumn)
            For Each objEach As DataGridViewColumn In m_objGrid.Columns
                objEach.DisplayIndex = objEach.Index
            Next
            For intRow As Integer = 1 To m_objGrid.Rows.Count - 1
                m_objGrid.Rows(intRow)(indexTo) = objValues(intRow - 1)
            Next
        End Sub
    End Class

    Public Class Row
        Private m_objGrid As C1FlexGrid
        Private m_intRow As Integer

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal row As Integer)
            m_objGrid = grid
            m_intRow = row
        End Sub

        ' Row 0 gives the column captions.
        Default Public Property Item(ByVal col As Integer) As Object
            Get
                If m_intRow = 0 Then Return m_objGrid.Columns(col).HeaderText
                Return m_objGrid.Cell(m_intRow, col).Value
            End Get
            Set(ByVal Value As Object)
                m_objGrid.Cell(m_intRow, col).Value = Value
            End Set
        End Property
    End Class

    Public Class RowCollection
        Private m_objGrid As C1FlexGrid

        Friend Sub New(ByVal grid As C1FlexGrid)
            m_objGrid = grid
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                Return New Row(m_objGrid, index)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return m_objGrid.DataRowCount + 1
            End Get
        End Property
    End Class

    Public Class C1FlexGrid
        Inherits DataGridView

        Public AllowDragging As AllowDraggingEnum
        Public Styles As New CellStyleCollection("")
        Private m_objCols As New ColumnCollection(Me)
        Private m_objRows As New RowCollection(Me)

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            RowHeadersVisible = False
        End Sub

        Public ReadOnly Property Cols() As ColumnCollection
            Get
                Return m_objCols
            End Get
        End Property

        Public Shadows ReadOnly Property Rows() As RowCollection
            Get
                Return m_objRows
            End Get
        End Property

        Friend ReadOnly Property DataRowCount() As Integer
            Get
                Return MyBase.Rows.Count
            End Get
        End Property

        Friend Function Cell(ByVal row As Integer, ByVal col As Integer) As DataGridViewCell
            Return MyBase.Rows(row - 1).Cells(col)
        End Function

        ' "count,fixed,...": makes that many columns, the first being the fixed one.
        Public WriteOnly Property ColumnInfo() As String
            Set(ByVal Value As String)
                Dim strParts() As String = Value.Split(","c)
                ClearColumns()
                For intIndex As Integer = 0 To CInt(strParts(0)) - 1
                    AddColumn(New DataGridViewTextBoxColumn())
                Next
            End Set
        End Property

        Private Sub AddColumn(ByVal column As DataGridViewColumn)
            column.SortMode = DataGridViewColumnSortMode.NotSortable
            Columns.Add(column)
        End Sub

        ' Keeps the fixed column and removes the rest.
        Private Sub ClearColumns()
            MyBase.Rows.Clear()
            While Columns.Count > 1
                Columns.RemoveAt(1)
            End While
        End Sub

        ' Shows the table: one column for each of its columns after the fixed one, a Boolean column
        ' as check boxes, and one grid row for each of its rows.
        Public Sub SetDataBinding(ByVal dataSource As DataSet, ByVal dataMember As String)
            Dim objTable As DataTable = dataSource.Tables(dataMember)
            Dim objColumn As DataGridViewColumn
            ClearColumns()
            For Each objDataColumn As DataColumn In objTable.Columns
                If objDataColumn.DataType Is GetType(Boolean) Then
                    objColumn = New DataGridViewCheckBoxColumn()
                Else
                    objColumn = New DataGridViewTextBoxColumn()
                End If
                objColumn.HeaderText = objDataColumn.ColumnName
                AddColumn(objColumn)
            Next
            For Each objDataRow As DataRow In objTable.Rows
                Dim objValues As New List(Of Object)
                objValues.Add(Nothing)
                objValues.AddRange(objDataRow.ItemArray)
                MyBase.Rows.Add(objValues.ToArray())
            Next
        End Sub

        Public Sub SetCellStyle(ByVal row As Integer, ByVal col As Integer, ByVal style As CellStyle)
            Cell(row, col).Style.Format = style.Format
        End Sub

        Public Sub SetCellCheck(ByVal row As Integer, ByVal col As Integer, ByVal check As CheckEnum)
            Cell(row, col).Value = (check = CheckEnum.Checked)
        End Sub

        Public Sub AutoSizeCols()
            AutoResizeColumns()
        End Sub

        ' A tick the user clicks counts at once.
        Protected Overrides Sub OnCurrentCellDirtyStateChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellDirtyStateChanged(e)
            If IsCurrentCellDirty Then CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub
    End Class

End Namespace
