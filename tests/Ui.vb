Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the tests' window work on one thread, starts the program's main window on a new
''' database, and answers the modal windows the program opens.
''' </summary>
Friend Module Ui

    Private ReadOnly work As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly uiThread As Thread = startThread()

    Private Function startThread() As Thread
        Dim t As New Thread(Sub()
                                For Each a As Action In work.GetConsumingEnumerable()
                                    a()
                                Next
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' Runs the test body on the window thread with the main window started on a new database
    ''' and no meter attached, then closes the window.
    ''' </summary>
    Sub WithMainForm(ByVal body As Action(Of MainForm))
        Dim err As Exception = Nothing
        Using done As New ManualResetEventSlim
            work.Add(Sub()
                         Dim frm As MainForm = Nothing
                         Try
                             Environment.SetEnvironmentVariable("TELDALOR_METER_FILE", Nothing)
                             File.Delete(MainForm.DBFile)
                             frm = New MainForm
                             frm.Show()
                             Application.DoEvents()
                             body(frm)
                         Catch ex As Exception
                             err = ex
                         Finally
                             If frm IsNot Nothing Then frm.Dispose()
                             done.Set()
                         End Try
                     End Sub)
            done.Wait()
        End Using
        If err IsNot Nothing Then Throw New Exception(err.ToString, err)
    End Sub

    ''' <summary>
    ''' Runs action; each modal window it opens is handed to answer, if given, and then closed.
    ''' Returns what the windows said: a message box its message, another window its title.
    ''' </summary>
    Function Answering(ByVal action As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim said As New List(Of String)
        Dim handled As New HashSet(Of Form)
        Dim failed As Exception = Nothing
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                       If f.Modal AndAlso f.Visible AndAlso handled.Add(f) Then
                                           Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                           said.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                                           Try
                                               If answer IsNot Nothing Then answer(f)
                                           Catch ex As Exception
                                               failed = ex
                                           Finally
                                               If f.Visible Then f.Close()
                                           End Try
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        If failed IsNot Nothing Then Throw New Exception(failed.Message, failed)
        Return said
    End Function

    Function Field(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(owner)
    End Function

    ''' <summary>
    ''' Clicks a control as the user does, raising its Click event.
    ''' </summary>
    Sub Click(ByVal c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Picks a value in a bound combo box as the user does.
    ''' </summary>
    Sub Choose(ByVal cb As ComboBox, ByVal value As Object)
        cb.SelectedValue = value
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cb, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Stores a glucose-family reading as a download does (user 1 is the seeded profile).
    ''' </summary>
    Sub AddReading(ByVal sDate As String, ByVal sTime As String, ByVal SubType As Integer, ByVal Value As String, ByVal Slot As Integer, Optional ByVal UserNo As Integer = 1)
        DB.ExecuteNonQuery("insert into MResult (UserNo, MDate, MTime, PParasType, PParasSubType, PValue1, PValue2, PValue3, PMeterSlotType, PAPSlot, SMPType, SValue1, Note, MeterNo, SaveDTime, PMeasuredStatus, SMeasuredStatus) " &
                           "values (@p0, @p1, @p2, 0, @p3, @p4, '0', '0', @p5, 0, 0, '0', '', 1, '', 0, 3)", UserNo, sDate, sTime, SubType, Value, Slot)
    End Sub

    ''' <summary>
    ''' Readings of two types, three days and two slots in November 2026, one in October, and one
    ''' of another user.
    ''' </summary>
    Sub AddNovemberReadings()
        AddReading("2026/10/20", "08:00", 1, "90", 1)
        AddReading("2026/11/02", "08:00", 1, "100", 1)
        AddReading("2026/11/03", "08:00", 1, "110", 1)
        AddReading("2026/11/03", "13:00", 1, "150", 2)
        AddReading("2026/11/04", "08:00", 2, "0.6", 1)
        AddReading("2026/11/05", "08:00", 1, "300", 1, 2)
    End Sub

    ''' <summary>
    ''' Sets a panel to the user-defined range from dFrom to dTo.
    ''' </summary>
    Sub ChooseDates(ByVal c As BGDataCondition, ByVal dFrom As Date, ByVal dTo As Date)
        Choose(c.CB_Date_Range, 100)
        c.DTP_BGFrom.Value = dFrom
        c.DTP_BGTo.Value = dTo
    End Sub

    Function Msg(ByVal key As String) As String
        Return MainForm.rm.GetString(key)
    End Function

End Module
