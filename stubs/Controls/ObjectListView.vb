' Stand-in for ObjectListView (BrightIdeasSoftware), which is not served: a details ListView that
' shows one row per model object, one cell per column's AspectName read from the object. Only the
' members 004's frmMapViewsDataView uses; the designer-only ones are kept and not acted on.
Imports System.ComponentModel

Namespace BrightIdeasSoftware

    Public Class OLVColumn
        Inherits ColumnHeader

        ''' <summary>The field or property of the model object this column shows.</summary>
        Public Property AspectName As String = ""
        Public Property IsEditable As Boolean = True
        Public Property Groupable As Boolean = True
        Public Property Hideable As Boolean = True
        Public Property Sortable As Boolean = True
        Public Property FillsFreeSpace As Boolean
        Public Property WordWrap As Boolean
        Public Property HeaderFont As Font
        Public Property MinimumWidth As Integer = -1
        Public Property CellVerticalAlignment As StringAlignment

        Friend Function GetValue(model As Object) As Object
            If model Is Nothing OrElse AspectName = "" Then Return Nothing
            Dim t As Type = model.GetType
            Dim p = t.GetProperty(AspectName)
            If p IsNot Nothing Then Return p.GetValue(model)
            Dim f = t.GetField(AspectName)
            If f IsNot Nothing Then Return f.GetValue(model)
            Return Nothing
        End Function
    End Class

    Public Class FormatCellEventArgs
        Inherits EventArgs

        Public ReadOnly Property Model As Object

        Public Sub New(model As Object)
            Me.Model = model
        End Sub
    End Class

    ''' <summary>
    ''' Each row's Tag holds its model object. As in ObjectListView, the objects are also kept apart
    ''' from the rows, so the ListView's own Items.Clear leaves them in Objects.
    ''' </summary>
    Public Class ObjectListView
        Inherits ListView
        Implements ISupportInitialize

        Public Event FormatCell As EventHandler(Of FormatCellEventArgs)

        Public ReadOnly Property AllColumns As New List(Of OLVColumn)
        Public Property EmptyListMsg As String = ""
        Public Property EmptyListMsgFont As Font
        Public Property CellEditUseWholeCell As Boolean
        Public Property CellPadding As Rectangle?
        Public Property AlternateRowBackColor As Color
        Public Property RowHeight As Integer = -1

        Public Sub New()
            View = View.Details
            FullRowSelect = True
        End Sub

        Private ReadOnly m_objects As New ArrayList

        Public ReadOnly Property Objects As IEnumerable
            Get
                Return m_objects
            End Get
        End Property

        Public ReadOnly Property SelectedObject As Object
            Get
                If SelectedItems.Count = 0 Then Return Nothing
                Return SelectedItems(0).Tag
            End Get
        End Property

        Public Sub AddObject(modelObject As Object)
            m_objects.Add(modelObject)
            Dim item As New ListViewItem With {.Tag = modelObject}
            FillRow(item)
            Items.Add(item)
        End Sub

        ''' <summary>Shows the object's current values again, or adds it when no row holds it.</summary>
        Public Sub UpdateObject(modelObject As Object)
            Dim item As ListViewItem = FindItem(modelObject)
            If item Is Nothing Then
                AddObject(modelObject)
            Else
                FillRow(item)
            End If
        End Sub

        ''' <summary>Shows every row's object's current values again, then repaints.</summary>
        Public Overrides Sub Refresh()
            For Each item As ListViewItem In Items
                FillRow(item)
            Next
            MyBase.Refresh()
        End Sub

        Public Sub UpdateObjects(modelObjects As ICollection)
            For Each o As Object In modelObjects
                UpdateObject(o)
            Next
        End Sub

        Public Sub RemoveObject(modelObject As Object)
            m_objects.Remove(modelObject)
            Dim item As ListViewItem = FindItem(modelObject)
            If item IsNot Nothing Then Items.Remove(item)
        End Sub

        Public Sub ClearObjects()
            m_objects.Clear()
            Items.Clear()
        End Sub

        ''' <summary>Orders the rows by the column's values (not their text), now and on later adds.</summary>
        Public Overloads Sub Sort(column As OLVColumn, order As SortOrder)
            ListViewItemSorter = New ColumnComparer(column, order)
        End Sub

        Private Class ColumnComparer
            Implements IComparer
            Private ReadOnly m_column As OLVColumn
            Private ReadOnly m_iSign As Integer

            Public Sub New(column As OLVColumn, order As SortOrder)
                m_column = column
                m_iSign = If(order = SortOrder.Descending, -1, 1)
            End Sub

            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                Return m_iSign * Comparer.Default.Compare(m_column.GetValue(CType(x, ListViewItem).Tag), m_column.GetValue(CType(y, ListViewItem).Tag))
            End Function
        End Class

        Private Function FindItem(modelObject As Object) As ListViewItem
            For Each item As ListViewItem In Items
                If Object.Equals(item.Tag, modelObject) Then Return item
            Next
            Return Nothing
        End Function

        Private Sub FillRow(item As ListViewItem)
            item.SubItems.Clear()
            For i As Integer = 0 To Columns.Count - 1
                Dim value As Object = CType(Columns(i), OLVColumn).GetValue(item.Tag)
                Dim sText As String = If(value Is Nothing, "", value.ToString)
                If i = 0 Then item.Text = sText Else item.SubItems.Add(sText)
                RaiseEvent FormatCell(Me, New FormatCellEventArgs(item.Tag))
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace gTrackBar

    ''' <summary>Stand-in for the gTrackBar slider: only its value.</summary>
    Public Class gTrackBar
        Inherits Control

        Public Property Value As Integer
    End Class

End Namespace
