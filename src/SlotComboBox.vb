' Wraps one combo box that always fills the control and lists meter slot types for selection.
' addSlotData rebuilds the list from a table of display text and slot values. The slots come from
' the SlotTypeShow bitmask in the global settings row when DBVersion is 111 or above, and from a
' fixed Gen, AC, PC list otherwise. Query mode appends an All entry.
Imports System.Data.SqlClient

Public Class SlotComboBox

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。

    End Sub
    Private Sub SlotComboBox_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles Me.Invalidated
        ' Runs on every invalidation, so the combo box is re-fitted after any resize or repaint of
        ' the control.
        ComboBox1.Top = 0
        ComboBox1.Left = 0
        ComboBox1.Width = Me.Width
        ComboBox1.Height = Me.Height
    End Sub
    Private Sub SlotComboBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox1.Top = 0
        ComboBox1.Left = 0
        ComboBox1.Width = Me.Width
        ComboBox1.Height = Me.Height
    End Sub
    Public Sub addSlotData(ByVal CBType As ComboBoxType)

        ' The data source is detached first because Items cannot be cleared while the list is
        ' bound.
        ComboBox1.DataSource = Nothing
        ComboBox1.Items.Clear()

        '類別表格
        Dim dt_Slot As New DataTable
        dt_Slot.Columns.Add("Display", GetType(String))
        dt_Slot.Columns.Add("value", GetType(Integer))

        If Convert.ToInt32(dt_SoftSetting.Rows(0).Item("DBVersion").ToString) >= 111 Then

            ' The mask becomes a binary string read from its rightmost digit, where digit i turns
            ' on slot value i; 11 gives "1011", which turns on slots 0, 1 and 3.
            Dim strTemp As String = Convert.ToString(Convert.ToInt32(dt_SoftSetting.Rows(0).Item("SlotTypeShow").ToString), 2)
            Dim i As Integer = 0 'Slot index
            Dim CurBit As String = "0"

            While strTemp.Length > 0

                CurBit = strTemp.Substring(strTemp.Length - 1, 1)
                If CurBit = "1" Then
                    ' A set bit whose index matches none of these five slot types adds no row.
                    Select Case i
                        Case MeterSlotType.Gen
                            dt_Slot.Rows.Add(MeterSlotType2Lang(MeterSlotType.Gen), MeterSlotType.Gen)
                        Case MeterSlotType.AC
                            dt_Slot.Rows.Add(MeterSlotType2Lang(MeterSlotType.AC), MeterSlotType.AC)
                        Case MeterSlotType.PC
                            dt_Slot.Rows.Add(MeterSlotType2Lang(MeterSlotType.PC), MeterSlotType.PC)
                        Case MeterSlotType.Exercise
                            dt_Slot.Rows.Add(MeterSlotType2Lang(MeterSlotType.Exercise), MeterSlotType.Exercise)
                        Case MeterSlotType.BedTime
                            dt_Slot.Rows.Add(MeterSlotType2Lang(MeterSlotType.BedTime), MeterSlotType.BedTime)
                    End Select
                End If

                strTemp = strTemp.Substring(0, strTemp.Length - 1) 'Remove lowest bit
                i = i + 1 'To next slot
            End While
        Else
            dt_Slot.Rows.Add(MeterSlotType2Lang(MeterSlotType.Gen), MeterSlotType.Gen)
            dt_Slot.Rows.Add(MeterSlotType2Lang(MeterSlotType.AC), MeterSlotType.AC)
            dt_Slot.Rows.Add(MeterSlotType2Lang(MeterSlotType.PC), MeterSlotType.PC)

        End If

        If CBType = ComboBoxType.Query Then
            ' All is added last, after every individual slot, and only in Query mode.
            dt_Slot.Rows.Add(MeterSlotType2Lang(MeterSlotType.All), MeterSlotType.All)
        End If

        ComboBox1.DataSource = dt_Slot
        ComboBox1.DisplayMember = "Display"
        ComboBox1.ValueMember = "value"

        ' Gen is preselected regardless of mode.
        ComboBox1.SelectedValue = CInt(MeterSlotType.Gen)

        ' Set the DropDownWidth.
        Dim g As System.Drawing.Graphics = Me.CreateGraphics()
        ' Uses the control's graphics to size the drop-down from the display texts in the table.
        ComboBox1.DropDownWidth = getComboboxDropDownWidth(dt_Slot, ComboBox1, g)
        g.Dispose()
    End Sub

    Public Enum ComboBoxType
        Query = 0
        Edit = 1
    End Enum

End Class
