' Keeps a list control in step with an inner grid named ListObject by holding one Panel per row in
' ListRow and exposing them through the default Row indexer. Setting DataSource passes the value
' to the grid and reassigns Rows from the grid's row count. When the grid's source changes, the
' inline editors are cleared and the row panels are torn down before Rows is assigned again. The
' m_Suspend flag is raised around these updates, and clearing it through the Suspend property is
' what asks for a ReDraw.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing

Partial Public Class TarafList
    ''' <summary>
    ''' One balloon tooltip serves every row panel, and RowToolTip reads and writes its text keyed
    ''' by each panel.
    ''' </summary>
    Private MyToolTip As New ToolTip With {.IsBalloon = True}
    Private Command As SQLite.SQLiteCommand
    Private ListRow() As Panel = Nothing
    Private OldVValue, OldHValue As Long
    Private m_Connection As SQLite.SQLiteConnection
    ''' <summary>
    ''' Code that writes this field directly, rather than through the Suspend property, never
    ''' triggers ReDraw.
    ''' </summary>
    Private m_Suspend As Boolean = False
    Private m_ForPrint As Boolean = False
    Private m_SelectedRow As Long = 0
    Private m_HoverRow As Long = 0
    Private m_Rows As Long = 0
    Private m_Row As Panel = Nothing
    Private SelectedColor As Color = ColorTranslator.FromOle(15781808)
    Private NoLoad As Boolean = False
    Private W1 As Long = 0, W2 As Long = 0, W3 As Long = 0
    Public Event SelectionChange As SelectionChangeEventHandler
    Public Event HoverChange As HoverChangeEventHandler
    Public Event RowClick As RowClickEventHandler
    Public Event RowDoubleClick As RowDoubleClickEventHandler
    Public Event RowMouseEnter As RowMouseEnterEventHandler
    Public Event RowMouseLeave As RowMouseLeaveEventHandler
    Public Event RowMouseDown As RowMouseDownEventHandler
    Public Event RowMouseMove As RowMouseMoveEventHandler
    Public Event RowMouseUp As RowMouseUpEventHandler
    Public Property Connection() As SQLite.SQLiteConnection
        Get
            Return m_Connection
        End Get
        Set(ByVal oNew As SQLite.SQLiteConnection)
            ' Errors raised in this setter are silently ignored.
            On Error Resume Next
            m_Connection = oNew
        End Set
    End Property
    Public Property DataSource() As Object
        Get
            Return ListObject.DataSource
        End Get
        Set(ByVal oNewValue As Object)
            On Error Resume Next
            Hover.Visible = False
            ListObject.DataSource = oNewValue
            ' Rows is reassigned while suspension is raised. The field is then cleared directly,
            ' so this path asks for no ReDraw through the Suspend setter.
            m_Suspend = True
            Rows = ListObject.Rows.Count
            m_Suspend = False
        End Set
    End Property
    Public ReadOnly Property VerticalScrollBar() As VScrollProperties
        Get
            Return Me.VerticalScroll
        End Get
    End Property
    Public ReadOnly Property HorizontalScrollBar() As HScrollProperties
        Get
            Return Me.HorizontalScroll
        End Get
    End Property
    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function GetDC(ByVal hwnd As Long) As Long
        'RETRIEVES A HANDLE TO A DISPLAY DEVICE CONTEXT (DC)
    End Function
    <DllImport("gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function GetPixel(ByVal hdc As Long, ByVal x As Integer, ByVal y As Integer) As Integer
        'RETURNS THE RGB COLOR VALUE NOT THE SYSTEM COLOR VALUE.
    End Function

    Default Public ReadOnly Property Row(ByVal lRow As Long) As Panel
        Get
            ' The index is not checked, so a value outside the array raises an error to the
            ' caller.
            Return ListRow(lRow)
        End Get
    End Property
    Public Property Suspend() As Boolean
        Get
            Return m_Suspend
        End Get
        Set(ByVal oNew As Boolean)
            On Error Resume Next
            m_Suspend = oNew
            ' Only clearing suspension redraws. Setting it to True just records the flag.
            If Not m_Suspend Then
                ReDraw(0, False)
            End If
        End Set
    End Property
    Public Property ForPrint() As Boolean
        Get
            Return m_ForPrint
        End Get
        Set(ByVal oNew As Boolean)
            On Error Resume Next
            Dim i As Integer
            m_ForPrint = oNew
            ' Every panel in the array is refreshed so it repaints under the new ForPrint value.
            For i = ListRow.GetLowerBound(0) To ListRow.GetUpperBound(0)
                ListRow(i).Refresh()
            Next
        End Set
    End Property
    Public Property RowToolTip(ByVal lRow As Long) As String
        Get
            Return MyToolTip.GetToolTip(ListRow(lRow))
        End Get
        Set(ByVal NewValue As String)
            On Error Resume Next
            ' Any error here is ignored, so no tooltip is set.
            MyToolTip.SetToolTip(ListRow(lRow), NewValue)
        End Set
    End Property
    Private Sub ListObject_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListObject.DataSourceChanged
        On Error Resume Next
        Dim l_No_Object_Change As Boolean
        Hover.Visible = False
        ' NoLoad is saved and forced to True around each editor reset, then restored, so if it was
        ' already True it stays True afterwards.
        l_No_Object_Change = NoLoad
        NoLoad = True
        txtField.Visible = False
        txtField.Text = ""
        txtField.AccessibleDescription = txtField.Text
        NoLoad = l_No_Object_Change
        l_No_Object_Change = NoLoad
        NoLoad = True
        cmbField.Visible = False
        cmbField.Text = ""
        cmbField.AccessibleDescription = cmbField.Text
        NoLoad = l_No_Object_Change
        ' Suspension stays raised through the whole rebuild and is cleared by the field at the
        ' end, without a ReDraw through the setter.
        m_Suspend = True
        m_SelectedRow = 0
        ' This loop counts panels from 1 to m_Rows, removing each from Controls before disposing
        ' it.
        For lThisRow As Long = 1 To m_Rows Step 1
            Controls.Remove(ListRow(lThisRow))
            ListRow(lThisRow).Dispose()
            ListRow(lThisRow) = Nothing
        Next
        ' set selection on first row
        ListObject.Rows(m_SelectedRow).Selected = True
        ' The array is dropped only after every panel in it has been released, and the count with
        ' it, so that Rows creates every panel again.
        ListRow = Nothing
        m_Rows = 0
        ' The count is rebuilt from the grid's row count under the new source.
        Rows = ListObject.Rows.Count
        m_Suspend = False
    End Sub
End Class
