''' <summary>
''' Holds the component's shared settings and the data access that its screens use. Para2Var fills
''' the connection and session fields from the tagged parameter string. InitSetup depends on those
''' fields and then reads the company, the branch list, the year and the user type through getdata
''' and getitem. Every query helper builds its command through NewCommand, on a new connection from
''' the provider factory that dsnCompType names, and binds its arguments in order to the query's ?
''' markers. The other routines are a division that returns 0 for a zero divisor, an item lookup in
''' the year's item table, a modal item pick list and a grid export to comma-separated text.
''' </summary>
Module ADGeneral
    ' Settings shared by the forms and modules of this component; Para2Var and InitSetup fill them.
    Public sErrMsg As String = ""
    Public sisCallObj As Boolean = False
    ''' <summary>
    ''' Invariant provider name that every query helper passes to DbProviderFactories.GetFactory;
    ''' dsnCompStr is that provider's connection string.
    ''' </summary>
    Public dsnCompType As String = ""
    Public dsnCompStr As String = ""
    Public sCompCode As String = ""
    Public sBranCode As String = ""
    Public sUserId As String = ""
    Public sYearId As String = ""
    Public sMenuid As String = ""
    Public sMenudesc As String = ""
    Public sFormname As String = ""
    Public sFormpara As String = ""
    Public sModuleId As String = ""
    Public sDLLName As String = ""
    Public sAccess As String = ""
    Public sLinkDoc As String = ""
    Public sUserType As String = ""
    Public sYearTag As String = ""
    Public sStartupPath As String = ""
    Public sComponentPath As String = ""
    Public sCompName As String = ""
    Public scompnameprint As String = ""
    ''' <summary>
    ''' Has the columns brancode and brandesc. InitSetup first sets an empty table with those
    ''' columns, so the table exists after InitSetup even when the branch read fails.
    ''' </summary>
    Public dtbranches As DataTable
    Public snoofbranches As Integer = 0
    Public mdatefm As Date = Today
    Public mdateto As Date = Today
    Public sbranlist As String = ""
    ''' <summary>
    ''' InitSetup sets both format strings: sDtQuery puts the year first and sDTDefaultFMT puts the
    ''' day first.
    ''' </summary>
    Public sDtQuery As String = ""
    Public sDTDefaultFMT As String = ""

    ''' <summary>
    ''' Returns the text between the first opening tag and the first closing tag. For s =
    ''' "&lt;CID&gt;01&lt;/CID&gt;" and mtag "CID", p1 = 1 and p2 = 8, so p1 becomes 1 + 3 + 2 = 6
    ''' and Mid returns 2 characters, "01".
    ''' </summary>
    Private Function GetTag(ByVal s As String, ByVal mtag As String) As String
        Dim p1 As Integer = InStr(s, "<" & mtag & ">")
        Dim p2 As Integer = InStr(s, "</" & mtag & ">")
        If p1 = 0 Or p2 = 0 Then
            Return ""
        End If
        p1 = p1 + Len(mtag) + 2
        Return Mid(s, p1, p2 - p1)
    End Function

    ' Reads the parameter string in the layout that ADLink builds.
    Public Sub Para2Var(ByVal s As String)
        ' A tag that is missing from s sets its field to "". Fields that have no tag here keep the
        ' values they already held.
        dsnCompType = GetTag(s, "CTYPE")
        dsnCompStr = GetTag(s, "CSTR")
        sCompCode = GetTag(s, "CID")
        sBranCode = GetTag(s, "BID")
        sUserId = GetTag(s, "UID")
        sMenudesc = GetTag(s, "MDES")
        sFormpara = GetTag(s, "FPAR")
        sYearId = GetTag(s, "YID")
        sAccess = GetTag(s, "ACCESS")
        sLinkDoc = GetTag(s, "LINKDOC")
    End Sub

    Public Sub InitSetup()
        Dim dt As DataTable
        sStartupPath = Application.StartupPath
        ' The components folder sits directly under the startup folder.
        sComponentPath = sStartupPath & "\components"
        sDtQuery = "yyyy-MM-dd"
        sDTDefaultFMT = "dd/MM/yyyy"
        ' These stand until the reads below succeed, so the form still opens when one fails.
        mdatefm = Today
        mdateto = Today
        sYearTag = ""
        dtbranches = New DataTable
        dtbranches.Columns.Add("brancode")
        dtbranches.Columns.Add("brandesc")
        snoofbranches = 0
        Try
            ' Each read uses the connection fields from Para2Var, so Para2Var has to run first.
            ' When a read returns no rows, the defaults set above stand.
            dt = getdata(dsnCompType, dsnCompStr, "select compname,compnameprint from adcomp where compcode=?", sCompCode)
            If dt.Rows.Count > 0 Then
                sCompName = dt.Rows(0)("compname").ToString
                scompnameprint = dt.Rows(0)("compnameprint").ToString
            End If
            ' Replaces the placeholder table with the rows read, and snoofbranches becomes their
            ' count.
            dtbranches = getdata(dsnCompType, dsnCompStr, "select brancode,brandesc from adbranch order by brancode")
            snoofbranches = dtbranches.Rows.Count
            dt = getdata(dsnCompType, dsnCompStr, "select datefm,dateto,yeartag from adyear where yearid=?", sYearId)
            If dt.Rows.Count > 0 Then
                mdatefm = CDate(dt.Rows(0)("datefm"))
                mdateto = CDate(dt.Rows(0)("dateto"))
                sYearTag = dt.Rows(0)("yeartag").ToString
            End If
            ' getitem returns "" when no aduser row matches the user id.
            sUserType = getitem(dsnCompType, dsnCompStr, "select usertype from aduser where userid=?", sUserId)
        Catch ex As Exception
            ' An exception stops the reads that remain. Its message is kept in sErrMsg and is not
            ' thrown, and the fields that earlier reads already set keep their new values.
            sErrMsg = ex.Message
        End Try
    End Sub

    ' A command on a new, closed connection of the provider mtype.
    Private Function NewCommand(ByVal mtype As String, ByVal mconstr As String, ByVal mquery As String, ByVal mparams() As Object) As Common.DbCommand
        ' The connection is not opened here. The caller owns the command and cmd.Connection and
        ' has to dispose both.
        Dim conn As Common.DbConnection = Common.DbProviderFactories.GetFactory(mtype).CreateConnection()
        conn.ConnectionString = mconstr
        Dim cmd As Common.DbCommand = conn.CreateCommand()
        cmd.CommandText = mquery
        ' Parameters are added without names, in argument order, so they bind to the ? markers by
        ' position. An empty array gives a command with no parameters.
        For Each v As Object In mparams
            Dim p As Common.DbParameter = cmd.CreateParameter()
            p.Value = v
            cmd.Parameters.Add(p)
        Next
        Return cmd
    End Function

    Public Function getdata(ByVal mtype As String, ByVal mconstr As String, ByVal mquery As String, ByVal ParamArray mparams() As Object) As DataTable
        Dim dt As New DataTable
        ' DbDataAdapter.Fill opens a closed connection and closes it again, so getdata never calls
        ' Open. The Using block disposes the command and the connection even when Fill throws, and
        ' the exception still reaches the caller.
        Dim da As Common.DbDataAdapter = Common.DbProviderFactories.GetFactory(mtype).CreateDataAdapter()
        Using cmd As Common.DbCommand = NewCommand(mtype, mconstr, mquery, mparams), conn As Common.DbConnection = cmd.Connection
            da.SelectCommand = cmd
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ' The same rows as getdata, after a first column rowid that numbers them from 1.
    Public Function getdataseq(ByVal mtype As String, ByVal mconstr As String, ByVal mquery As String) As DataTable
        Dim dt As DataTable = getdata(mtype, mconstr, mquery)
        ' SetOrdinal(0) moves the new column in front of the query's columns. With three rows,
        ' rowid becomes 1, 2 and 3.
        dt.Columns.Add("rowid", GetType(Integer)).SetOrdinal(0)
        For i As Integer = 0 To dt.Rows.Count - 1
            dt.Rows(i)("rowid") = i + 1
        Next
        ' After AcceptChanges the rowid writes no longer count as changes, so the rows are
        ' Unchanged.
        dt.AcceptChanges()
        Return dt
    End Function

    Public Function getitem(ByVal mtype As String, ByVal mconstr As String, ByVal mquery As String, ByVal ParamArray mparams() As Object) As String
        ' The array is passed on as the ParamArray itself, so the arguments keep their order.
        Dim dt As DataTable = getdata(mtype, mconstr, mquery, mparams)
        If dt.Rows.Count < 1 Then
            Return ""
        End If
        ' Only the first column of the first row is read. A database null gives "" through
        ' DBNull.ToString.
        Return dt.Rows(0)(0).ToString
    End Function

    ' Returns "" when the statement runs, else the error's message.
    Public Function exec_sql(ByVal mtype As String, ByVal mconstr As String, ByVal mquery As String, ByVal ParamArray mparams() As Object) As String
        Try
            Using cmd As Common.DbCommand = NewCommand(mtype, mconstr, mquery, mparams), conn As Common.DbConnection = cmd.Connection
                ' ExecuteNonQuery needs an open connection, unlike Fill, so the connection is
                ' opened here.
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' Failures in Open and in ExecuteNonQuery both come back as text, so a caller tests
            ' for "" to know the statement succeeded.
            Return ex.Message
        End Try
        Return ""
    End Function

    Public Function calcDiv(ByVal a As Double, ByVal b As Double) As Double
        ' calcDiv(5, 0) returns 0 instead of infinity; calcDiv(1500, 120) returns 12.5.
        If b = 0 Then
            Return 0
        End If
        Return a / b
    End Function

    Public Function GetItems(ByVal mitemcode As String) As DataTable
        ' The item table's name is icitems followed by sYearTag, so InitSetup has to have read the
        ' year first.
        Return getdata(dsnCompType, dsnCompStr, "select itemcode,itemdesc from icitems" & sYearTag & " where itemcode=?", mitemcode)
    End Function

    ' A modal pick list; a double-click or Enter on a row returns its mfield, closing returns mvalue.
    Public Function HelpShow(ByVal mhelpname As String, ByVal mformname As String, ByVal mvalue As String, ByVal mfield As String, ByVal mbrancode As Integer, ByVal mfilter As String) As String
        Dim mresult As String = mvalue
        ' Any other help name returns mvalue at once and shows no window.
        If mhelpname <> "itemcode" Then
            Return mresult
        End If
        Dim frmH As New Form
        Dim grdH As New DataGridView
        frmH.Name = "HelpShow"
        frmH.Text = "Help : Item Code"
        frmH.Size = New Size(600, 400)
        frmH.StartPosition = FormStartPosition.CenterScreen
        grdH.Dock = DockStyle.Fill
        grdH.ReadOnly = True
        grdH.AllowUserToAddRows = False
        grdH.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' Lists only items whose iscancel is null or not above zero, sorted by code.
        grdH.DataSource = getdata(dsnCompType, dsnCompStr, "select itemcode,itemdesc from icitems" & sYearTag & " where (iscancel is null or iscancel<=0) order by itemcode")
        frmH.Controls.Add(grdH)
        ' mresult is captured by both handlers. mfield has to be itemcode or itemdesc, the query's
        ' two columns, or the Cells lookup fails.
        AddHandler grdH.CellDoubleClick, Sub(sender As Object, e As DataGridViewCellEventArgs)
                                              If e.RowIndex >= 0 Then
                                                  mresult = grdH.Rows(e.RowIndex).Cells(mfield).Value.ToString
                                                  frmH.Close()
                                              End If
                                          End Sub
        ' PreviewKeyDown sees Enter before the grid's own key handling.
        AddHandler grdH.PreviewKeyDown, Sub(sender As Object, e As PreviewKeyDownEventArgs)
                                            If e.KeyCode = Keys.Enter AndAlso grdH.CurrentRow IsNot Nothing Then
                                                mresult = grdH.CurrentRow.Cells(mfield).Value.ToString
                                                frmH.Close()
                                            End If
                                        End Sub
        ' ShowDialog blocks until a handler or the user closes the window. A modal form is not
        ' disposed by Close, so Dispose is called here.
        frmH.ShowDialog()
        frmH.Dispose()
        Return mresult
    End Function

    ' Writes the grid's visible columns: a header line, then one line a row, comma-separated.
    Public Sub ExportToCsV(ByVal grid As DataGridView, ByVal mfilename As String)
        Dim sb As New System.Text.StringBuilder
        Dim cols As New List(Of DataGridViewColumn)
        ' Columns are taken in the order of the Columns collection, which may differ from the
        ' order shown on screen.
        For Each col As DataGridViewColumn In grid.Columns
            If col.Visible Then
                cols.Add(col)
            End If
        Next
        sb.AppendLine(String.Join(",", cols.Select(Function(c) c.HeaderText)))
        For Each row As DataGridViewRow In grid.Rows
            ' Convert.ToString turns an empty cell (Nothing) into "", so the line keeps one field
            ' for each column.
            sb.AppendLine(String.Join(",", cols.Select(Function(c) Convert.ToString(row.Cells(c.Index).Value))))
        Next
        ' Replaces any file that already exists at mfilename.
        System.IO.File.WriteAllText(mfilename, sb.ToString)
    End Sub
End Module
