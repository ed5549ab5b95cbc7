' Opens the screen the way the host does, on the test database, and answers the dialogs it opens.
Module Helpers
    ''' <summary>
    ''' The test database's ODBC connection. Para uses it by default, and Sql and Rows always use
    ''' it.
    ''' </summary>
    Public Const ConnStr As String = "Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=5432;Database=drarelio_test;Uid=drarelio;Pwd=drarelio;"
    ''' <summary>
    ''' Lets GetMethod and GetField reach non-public instance members such as the grid's
    ''' OnCellDoubleClick and the message box's text field.
    ''' </summary>
    Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance

    ''' <summary>
    ''' Builds the tag string that Para2Var parses. Company, menu description, year and access are
    ''' fixed; only the branch, user, linked document and connection change between calls.
    ''' </summary>
    Function Para(Optional bid As String = "1", Optional uid As String = "admin", Optional linkdoc As String = "", Optional connection As String = ConnStr) As String
        Return "<CTYPE>System.Data.Odbc</CTYPE><CSTR>" & connection & "</CSTR><CID>01</CID><BID>" & bid & "</BID><UID>" & uid &
            "</UID><MDES>Stock Valuation</MDES><FPAR></FPAR><YID>2026</YID><ACCESS>11111</ACCESS><LINKDOC>" & linkdoc & "</LINKDOC>"
    End Function

    Sub Sql(ByVal query As String)
        ' exec_sql reports failure only through its return value, so the message is rethrown here
        ' to make the test fail.
        Dim msg As String = exec_sql("System.Data.Odbc", ConnStr, query)
        If msg <> "" Then Throw New Exception(msg)
    End Sub

    Function Rows(ByVal query As String) As DataTable
        Return getdata("System.Data.Odbc", ConnStr, query)
    End Function

    ' The test data, and no saved dates, so the year row's dates stand.
    Sub Reset()
        ' The whole script is sent as one command text.
        Sql(IO.File.ReadAllText(IO.Path.Combine(Application.StartupPath, "data.sql")))
        For Each f As String In {"datefm.txt", "dateto.txt"}
            ' File.Delete does nothing when the file is absent, so Reset can run before any dates
            ' have been saved.
            IO.File.Delete(IO.Path.Combine(Application.StartupPath, "parameters", f))
        Next
    End Sub

    Function OpenForm(Optional bid As String = "1", Optional uid As String = "admin", Optional linkdoc As String = "") As ICValuManual
        ' Show is used instead of ShowDialog so the test keeps running. DoEvents lets pending
        ' window messages be handled before the test reads the form.
        Dim frm As ICValuManual = CType(New MAINCLASS().CallForm(Para(bid, uid, linkdoc)), ICValuManual)
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    Function ShowItem(ByVal frm As ICValuManual, ByVal item As String) As ICValuManual
        frm.itemcdfm.Text = item
        frm.cmdShowReport.PerformClick()
        Return frm
    End Function

    Sub Expect(ByVal expected As Object, ByVal actual As Object, ByVal what As String)
        ' Values are compared by their string forms, so 3 equals "3" and True equals "True".
        If CStr(expected) <> CStr(actual) Then
            Throw New Exception(what & ": expected [" & CStr(expected) & "] but was [" & CStr(actual) & "]")
        End If
    End Sub

    ' A cell's value as a number with the trailing zeros gone, e.g. 12.5000 gives "12.5".
    Function Num(ByVal grid As DataGridView, ByVal row As Integer, ByVal col As String) As String
        Return CDec(grid.Rows(row).Cells(col).Value).ToString("0.####")
    End Function

    Sub EditCell(ByVal g As DataGridView, ByVal row As Integer, ByVal col As String, ByVal value As String)
        ' The value is typed into the editing control and the edit is ended, so the grid raises
        ' its end-of-edit events as it would for a user.
        g.CurrentCell = g.Rows(row).Cells(col)
        g.BeginEdit(True)
        g.EditingControl.Text = value
        g.EndEdit()
    End Sub

    Function Invoke(ByVal target As Object, ByVal method As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType.GetMethod(method, Flags).Invoke(target, args)
    End Function

    ' Runs action; each modal window that opens meanwhile is described in the list returned: a
    ' message box by its text, answered with answer; any other by handle, which must close it.
    Function Dialogs(ByVal action As Action, Optional answer As DialogResult = DialogResult.Yes, Optional handle As Func(Of Form, String) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, including inside the message loop of a
        ' modal window that action opens.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' Reverse puts the most recently opened form first. Exit For
                               ' handles one window on each tick.
                               For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse
                                   If f.Modal AndAlso f.Visible Then
                                       If f.GetType.Name = "MessageBoxForm" Then
                                           seen.Add(CStr(f.GetType.GetField("msgbox_text", Flags).GetValue(f)))
                                           ' Setting DialogResult on a modal form closes it with
                                           ' that answer.
                                           f.DialogResult = answer
                                       ElseIf handle Is Nothing Then
                                           seen.Add(f.GetType.Name)
                                           f.Close()
                                       Else
                                           seen.Add(handle(f))
                                       End If
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            ' Disposing the timer in Finally stops it from acting on windows in later tests, even
            ' when action throws.
            t.Dispose()
        End Try
        Return seen
    End Function
End Module
