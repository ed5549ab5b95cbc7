' Shows a stock ledger for one item across the checked branches and lets the user re-price its
' transactions. ShowLedger builds an opening-balance, debit and credit union over the year-tagged
' ictran table, then fills running quantity, amount and rate columns in memory and binds the
' result to DataGridView1. Editing a rate in the grid recomputes amounts and balances from that
' row down. Saving writes each row's rate and rounded cost back to ictran, regenerates its ledger
' links and then reloads the ledger. The report, navigation and save handlers all share the item
' code in itemcdfm, the date pickers and the branch list held in sbranlist.
Imports MySql.Data.MySqlClient
Imports System.Text
Imports VB = Microsoft.VisualBasic
Public Class ICValuManual

    ''' <summary>
    ''' Each handler rebuilds this SQL text from scratch before running it, so a value here is only
    ''' meaningful until the next handler runs.
    ''' </summary>
    Dim mQuery As String
    ''' <summary>
    ''' Holds the text returned by exec_sql in cmdSav_Click; any non-blank value is treated as a
    ''' failure.
    ''' </summary>
    Dim mErrMessage As String

    ''' <summary>
    ''' Each flag is True when the matching character of sAccess is "1", in the order add, edit,
    ''' delete, print. For example, "1101" grants add, edit and print but not delete.
    ''' </summary>
    Dim AlowAdd As Boolean
    Dim AlowEdt As Boolean
    Dim AlowDel As Boolean
    Dim AlowPrnt As Boolean

    ''' <summary>
    ''' The ledger rows behind the grid. ShowLedger replaces this table on every run, so grid edits
    ''' that have not been saved are lost whenever the ledger is reloaded.
    ''' </summary>
    Dim dtTable As Data.DataTable

    ''' <summary>
    ''' Makes Enter act like Tab in text boxes, combo boxes and date pickers, so data entry moves
    ''' forward control by control. Every other key, and Enter in any other control, goes to the
    ''' base handler unchanged.
    ''' </summary>
    Protected Overloads Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' The key is read from the message's WParam, which carries no modifier bits, so
        ' Shift+Enter and Ctrl+Enter also match Keys.Return.
        Select Case (CType(msg.WParam.ToInt32(), System.Windows.Forms.Keys))
            Case Keys.Return
                Dim strControlType As String = Me.ActiveControl.GetType.Name.ToUpper()

                ' This compares the exact runtime class name, so a control derived from TextBox,
                ' ComboBox or DateTimePicker does not match and keeps its default Enter behaviour.
                If strControlType = "TextBox".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True

                ElseIf strControlType = "ComboBox".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True

                ElseIf strControlType = "DateTimePicker".ToUpper Then
                    SendKeys.Send("{tab}")
                    Return True

                Else
                    Return MyBase.ProcessCmdKey(msg, keyData)
                End If

            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal. For example,
    ''' O'Ring becomes O''Ring.
    ''' </summary>
    Private Function SqlStr(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Sets up the title, permissions, branch list and period. If an item code is already present,
    ''' it also shows the ledger straight away.
    ''' </summary>
    Private Sub ICValuManual_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dtBranch As Data.DataTable

        Dim FileVersion As String = ""
        Dim AssemblyFile As String
        ' The version shown in the title is read from a DLL named after this assembly in
        ' sComponentPath. If that file is missing, FileVersion stays empty and the title ends in
        ' "Ver. ".
        AssemblyFile = Me.GetType.Assembly.GetName.Name
        AssemblyFile &= ".dll"
        If System.IO.File.Exists(sComponentPath & "\" & AssemblyFile) Then
            Dim myFVI As FileVersionInfo
            myFVI = FileVersionInfo.GetVersionInfo(sComponentPath & "\" & AssemblyFile)
            FileVersion = myFVI.FileVersion
        End If
        ' The title is built from the menu text, the company and the user.
        Me.Text = sMenudesc & " @ " & sCompName & " (" & sUserId & ") Ver. " & FileVersion

        ' Mid returns an empty string past the end of sAccess, so a short access string leaves the
        ' remaining flags False.
        AlowAdd = (Mid(sAccess, 1, 1) = "1")
        AlowEdt = (Mid(sAccess, 2, 1) = "1")
        AlowDel = (Mid(sAccess, 3, 1) = "1")
        AlowPrnt = (Mid(sAccess, 4, 1) = "1")

        BranchList.Enabled = True
        BranchList.Items.Clear()
        Dim i As Integer
        ' Items are added in the same order as the rows of dtbranches, so index i in the list is
        ' row i of the table. SetItemCheckState relies on this.
        dtBranch = dtbranches
        For i = 0 To dtBranch.Rows.Count - 1
            BranchList.Items.Add(dtBranch.Rows(i).Item("brancode") & " - " & dtBranch.Rows(i).Item("brandesc"))
            ' Only the user's current branch starts checked.
            If dtBranch.Rows(i).Item("brancode") = sBranCode Then
                BranchList.SetItemCheckState(i, CheckState.Checked)
            End If
        Next
        ' With a single branch, the list and its buttons are hidden. The list is still filled and
        ' the branch is still checked, so cmdShowReport always finds at least one branch.
        BranchList.Visible = (snoofbranches > 1)
        BranAll.Visible = (snoofbranches > 1)
        BranDefault.Visible = (snoofbranches > 1)

        ' Restores the period saved by cmdShowReport. Resume Next means a missing file or text
        ' that CDate cannot parse leaves mdatefm or mdateto at its existing value.
        On Error Resume Next
        If System.IO.File.Exists(sStartupPath & "\parameters\datefm.txt") Then
            mdatefm = CDate(System.IO.File.ReadAllText(sStartupPath & "\parameters\datefm.txt"))
        End If
        If System.IO.File.Exists(sStartupPath & "\parameters\dateto.txt") Then
            mdateto = CDate(System.IO.File.ReadAllText(sStartupPath & "\parameters\dateto.txt"))
        End If
        On Error GoTo 0

        datefm.Value = mdatefm
        dateto.Value = mdateto
        ' A linked document code passed in through sLinkDoc preloads the item. Setting the text
        ' also fires itemcdfm_TextChanged, which looks up the description.
        If Len(Trim(sLinkDoc)) <> 0 Then
            itemcdfm.Text = sLinkDoc
        End If

        ' sbranlist is not rebuilt here, so this first ledger uses whatever list is already set.
        ' When that list is empty, ShowLedger leaves out the branch filter.
        If Len(Trim(itemcdfm.Text)) > 0 Then
            mdatefm = datefm.Value
            mdateto = dateto.Value
            Call ShowLedger()
        End If
    End Sub
    ''' <summary>
    ''' Opens the item lookup and then fills the description from GetItems.
    ''' </summary>
    Private Sub h_itemcdfm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles h_itemcdfm.Click
        ' CInt(sBranCode) raises an error if the branch code is not numeric. The text box takes
        ' whatever HelpShow returns.
        itemcdfm.Text = HelpShow("itemcode", Me.Name, itemcdfm.Text, "itemcode", CInt(sBranCode), "")
        itemcdfm_desc.Text = ""
        Dim dt As DataTable
        dt = GetItems(itemcdfm.Text)
        ' The description is cleared first, so an unknown code or a NULL description leaves the
        ' box empty.
        If dt.Rows.Count > 0 Then
            If IsDBNull(dt.Rows(0)("itemdesc")) Then
            Else
                itemcdfm_desc.Text = Trim(dt.Rows(0)("itemdesc"))
            End If
        End If
        itemcdfm.Focus()
    End Sub
    ''' <summary>
    ''' F2 opens the same item lookup as the help button, without leaving the keyboard.
    ''' </summary>
    Private Sub itemcdfm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles itemcdfm.KeyDown
        Dim dt As DataTable
        If e.KeyCode = Keys.F2 Then
            itemcdfm.Text = HelpShow("itemcode", Me.Name, itemcdfm.Text, "itemcode", CInt(sBranCode), "")
            itemcdfm_desc.Text = ""
            dt = GetItems(itemcdfm.Text)
            If dt.Rows.Count > 0 Then
                If IsDBNull(dt.Rows(0)("itemdesc")) Then
                Else
                    itemcdfm_desc.Text = Trim(dt.Rows(0)("itemdesc"))
                End If
            End If
            itemcdfm.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Saves the period, builds the branch list, picks a default item when none is given, then
    ''' shows the ledger.
    ''' </summary>
    Private Sub cmdShowReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShowReport.Click
        Dim dt As Data.DataTable
        mdatefm = datefm.Value
        mdateto = dateto.Value

        On Error Resume Next
        ' The dates are written in sDtQuery format so that ICValuManual_Load can read them back
        ' with CDate. Write failures are ignored.
        System.IO.File.WriteAllText(sStartupPath & "\parameters\datefm.txt", Format(mdatefm, sDtQuery))
        System.IO.File.WriteAllText(sStartupPath & "\parameters\dateto.txt", Format(mdateto, sDtQuery))
        On Error GoTo 0

        sbranlist = ""
        Dim itemx As Object
        For Each itemx In BranchList.CheckedItems
            If Len(Trim(sbranlist)) <> 0 Then
                sbranlist = sbranlist & ","
            End If
            ' The branch code is the part of each checked entry before " - ": "10 - Main"
            ' contributes 10. The list goes into the SQL unquoted, e.g. in(1,10).
            sbranlist = sbranlist & Split(itemx.ToString, " - ")(0)
        Next
        ' The ledger queries need at least one branch, so showing is refused when nothing is
        ' checked.
        If Not (Len(Trim(sbranlist)) > 0) Then
            MsgBox("Invalid Branch Selection!")
            Exit Sub
        End If

        ' With no item code, the lowest code that has live stock transactions in the checked
        ' branches is chosen.
        If Not (Len(Trim(itemcdfm.Text)) > 0) Then
            mQuery = "Select min(itemcode) as itemcode "
            mQuery = mQuery & "from ictran" & sYearTag & " "
            mQuery = mQuery & "where (iscancel is null or iscancel<=0) and stcktran>=1 "
            If Len(Trim(itemcdfm.Text)) Then
                mQuery = mQuery & "and itemcode between '" & SqlStr(itemcdfm.Text) & "' and '" & SqlStr(itemcdfm.Text) & "' "
            End If
            If Len(Trim(sbranlist)) > 0 Then
                mQuery = mQuery & "and brancode in(" & sbranlist & ") "
            End If

            ' MIN over no matching rows returns a single NULL row, so the item code becomes empty
            ' rather than keeping its old value.
            dt = getdata(dsnCompType, dsnCompStr, mQuery)
            If dt.Rows.Count >= 1 Then
                itemcdfm.Text = IIf(IsDBNull(dt.Rows(0)("itemcode")), "", dt.Rows(0)("itemcode"))
            End If
        End If

        ' The description box is only overwritten when the item exists. An unknown code keeps the
        ' previous description.
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & SqlStr(itemcdfm.Text) & "' "

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dt.Rows(0)("itemdesc")), "", dt.Rows(0)("itemdesc"))
        End If

        Call ShowLedger()
    End Sub
    ''' <summary>
    ''' Builds the ledger for itemcdfm between the two dates. The result has one opening row per
    ''' branch and location, followed by each debit and credit in the period, with running balances
    ''' computed afterwards.
    ''' </summary>
    Private Sub ShowLedger()
        mdatefm = datefm.Value
        mdateto = dateto.Value
        Me.Cursor = Cursors.AppStarting
        ' The outer select fixes the column order and names that the grid setup, CellEndEdit and
        ' ConvertToHtmlFile look up. BalRate starts at 0 and is filled in the loop below.
        mQuery = "select VochDate,BranCode,VochType,VochNo,TranNo,LocaDesc,"
        mQuery = mQuery & "isnull(dt.DrQty,0) as DrQty,isnull(dt.DrRate,0) as DrRate,isnull(dt.DrAmnt,0) as DrAmnt,"
        mQuery = mQuery & "isnull(dt.CrQty,0) as CrQty,isnull(dt.CrRate,0) as CrRate,isnull(dt.CrAmnt,0) as CrAmnt,"
        mQuery = mQuery & "isnull(dt.BalQty,0) as BalQty,0.0000 as BalRate,isnull(dt.BalAmnt,0) as BalAmnt "
        mQuery = mQuery & "from ("
        'bal bf
        mQuery = mQuery & "select a.brancode,0.0000 as seqno,0.0000 as tranno,a.locacode,c.locadesc,"
        mQuery = mQuery & "'" & Format(mdatefm, sDtQuery) & "' as vochdate,'OP' as vochtype,'OPENING' as vochno,"
        ' Quantity and cost are summed with their drcrsign, so the net position before the period
        ' lands in the debit columns. A net outflow shows as a negative DrQty. For example, 10
        ' received and 4 issued gives DrQty 6.
        mQuery = mQuery & "sum(abs(isnull(a.qty,0))*a.drcrsign) as drqty,0 as drrate,sum(abs(isnull(a.costamnt,0))*a.drcrsign) as dramnt,"
        mQuery = mQuery & "0.0000 as crqty,0.0000 as crrate,0.0000 as cramnt,"
        mQuery = mQuery & "0.0000 as balqty,0.0000 as balrate,0.0000 as balamnt "
        mQuery = mQuery & "from ((ictran" & sYearTag & " a "
        mQuery = mQuery & "left join icitems" & sYearTag & " b on b.itemcode=a.itemcode) "
        mQuery = mQuery & "left join icloca" & sYearTag & " c on c.brancode=a.brancode and c.locacode=a.locacode) "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.stcktran=1 "
        ' The comparison is strict, so transactions dated exactly on the from-date fall in the
        ' period rows, not in the opening.
        mQuery = mQuery & "and a.vochdate<'" & Format(mdatefm, sDtQuery) & "' "
        mQuery = mQuery & "and a.itemcode='" & SqlStr(itemcdfm.Text) & "' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and a.brancode in(" & sbranlist & ") "
        End If
        ' One opening row is produced per branch and location that had stock transactions before
        ' the from-date.
        mQuery = mQuery & "group by a.brancode,a.locacode,c.locadesc "
        mQuery = mQuery & "union all "

        'debit
        mQuery = mQuery & "select a.brancode,1 as seqno,a.tranno,a.locacode,c.locadesc,"
        mQuery = mQuery & "a.vochdate,a.vochtype,a.vochno,"
        mQuery = mQuery & "(abs(isnull(a.qty,0))),a.costrate,(abs(isnull(a.costamnt,0))),"
        mQuery = mQuery & "0,0,0,"
        mQuery = mQuery & "0,0,0 "
        mQuery = mQuery & "from ((ictran" & sYearTag & " a "
        mQuery = mQuery & "left join icitems" & sYearTag & " b on b.itemcode=a.itemcode) "
        mQuery = mQuery & "left join icloca" & sYearTag & " c on c.brancode=a.brancode and c.locacode=a.locacode) "
        ' Only stcktran=1 rows are counted here, while the navigation buttons look for
        ' stcktran>=1.
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.stcktran=1 and a.drcrsign=1 "
        mQuery = mQuery & "and a.itemcode='" & SqlStr(itemcdfm.Text) & "' "
        ' BETWEEN includes both end dates.
        mQuery = mQuery & "and a.vochdate between '" & Format(mdatefm, sDtQuery) & "' and '" & Format(mdateto, sDtQuery) & "' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and a.brancode in(" & sbranlist & ") "
        End If
        mQuery = mQuery & "union all "

        'credit
        mQuery = mQuery & "select a.brancode,2 as seqno,a.tranno,a.locacode,c.locadesc,"
        mQuery = mQuery & "a.vochdate,a.vochtype,a.vochno,"
        mQuery = mQuery & "0,0,0,"
        mQuery = mQuery & "(abs(isnull(a.qty,0))),a.costrate,(abs(isnull(a.costamnt,0))),"
        mQuery = mQuery & "0,0,0 "
        mQuery = mQuery & "from ((ictran" & sYearTag & " a "
        mQuery = mQuery & "left join icitems" & sYearTag & " b on b.itemcode=a.itemcode) "
        mQuery = mQuery & "left join icloca" & sYearTag & " c on c.brancode=a.brancode and c.locacode=a.locacode) "
        mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.stcktran=1 and a.drcrsign=-1 "
        mQuery = mQuery & "and a.itemcode='" & SqlStr(itemcdfm.Text) & "' "
        mQuery = mQuery & "and a.vochdate between '" & Format(mdatefm, sDtQuery) & "' and '" & Format(mdateto, sDtQuery) & "' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and a.brancode in(" & sbranlist & ") "
        End If

        mQuery = mQuery & ") dt "
        ' The running balance depends on this order: date, then branch, then opening, debit and
        ' credit. Changing it changes every BalQty and BalAmnt.
        mQuery = mQuery & "order by dt.vochdate,dt.brancode,dt.seqno,dt.vochtype,dt.vochno,dt.tranno "

        ' The grid setup below expects a rowid column that the query itself does not select.
        dtTable = getdataseq(dsnCompType, dsnCompStr, mQuery)

        Dim dr As DataRow
        Dim dblBalQty As Double
        Dim dblBalance As Double
        ttrdr.Text = "0"
        ttrcr.Text = "0"
        dblBalQty = 0
        dblBalance = 0
        ' Balances run over all rows together, not per branch or location. For example, opening 10
        ' for 100 followed by a receipt of 5 for 60 gives BalQty 15 and BalAmnt 160. An issue of 3
        ' for 30 then gives 12 and 130.
        For Each dr In dtTable.Rows
            dblBalQty += IIf(IsDBNull(dr("drqty")), 0, Val(dr("drqty")))
            dblBalQty -= IIf(IsDBNull(dr("crqty")), 0, Val(dr("crqty")))
            dblBalance += IIf(IsDBNull(dr("dramnt")), 0, Val(dr("dramnt")))
            dblBalance -= IIf(IsDBNull(dr("cramnt")), 0, Val(dr("cramnt")))
            ' The debit total includes the opening rows' net quantity, so a negative opening
            ' reduces it.
            ttrdr.Text = Val(ttrdr.Text) + IIf(IsDBNull(dr("drqty")), 0, Val(dr("drqty")))
            ttrcr.Text = Val(ttrcr.Text) + IIf(IsDBNull(dr("crqty")), 0, Val(dr("crqty")))
            dr("balqty") = dblBalQty
            dr("balamnt") = dblBalance
            ' The rate is calcDiv of the running amount and the running quantity, rounded to 4
            ' places. In the example above, this is calcDiv(160, 15) and then calcDiv(130, 12).
            dr("balrate") = Math.Round(calcDiv(dblBalance, dblBalQty), 4)
        Next
        ' Marks the computed balances as unchanged, so the table holds no pending row changes
        ' after the fill.
        dtTable.AcceptChanges()

        ' The grid is bound to the table's view, so edits and CellEndEdit recalculations write
        ' straight into dtTable.
        DataGridView1.DataSource = dtTable.DefaultView

        With DataGridView1
            ' The grid itself is editable, and columns are then locked one by one. Only drrate and
            ' crrate stay open.
            .ReadOnly = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = True
            .ColumnHeadersVisible = True
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            .MultiSelect = True
        End With

        With DataGridView1
            ' These column lookups throw if the query stops returning a column by this exact name.
            .Columns("rowid").Width = 35
            .Columns("rowid").HeaderText = "S.No."
            ' Mono looks grid columns up by their exact name, so the names here are in the lower
            ' case in which the database returns the query's columns.
            .Columns("vochdate").Width = 70
            .Columns("vochdate").ReadOnly = True
            .Columns("vochdate").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("brancode").Width = 35
            .Columns("brancode").ReadOnly = True
            .Columns("brancode").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("vochtype").Width = 50
            .Columns("vochtype").ReadOnly = True
            .Columns("vochtype").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("vochno").Width = 70
            .Columns("vochno").ReadOnly = True
            .Columns("vochno").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("tranno").Width = 35
            .Columns("tranno").ReadOnly = True
            .Columns("tranno").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("locadesc").Width = 80
            .Columns("locadesc").ReadOnly = True
            .Columns("locadesc").DefaultCellStyle.BackColor = Color.WhiteSmoke

            .Columns("drqty").Width = 65
            .Columns("drqty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("drqty").ReadOnly = True
            .Columns("drqty").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("drrate").Width = 65
            .Columns("drrate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ' The receipt rate can be edited. Changing it triggers DataGridView1_CellEndEdit.
            .Columns("drrate").ReadOnly = False
            .Columns("drrate").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("dramnt").Width = 65
            .Columns("dramnt").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("dramnt").ReadOnly = True
            .Columns("dramnt").DefaultCellStyle.BackColor = Color.WhiteSmoke

            .Columns("crqty").Width = 65
            .Columns("crqty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("crqty").ReadOnly = True
            .Columns("crqty").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("crrate").Width = 65
            .Columns("crrate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ' The issue rate is editable and is drawn on a white background.
            .Columns("crrate").ReadOnly = False
            .Columns("crrate").DefaultCellStyle.BackColor = Color.White
            .Columns("cramnt").Width = 65
            .Columns("cramnt").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("cramnt").ReadOnly = True
            .Columns("cramnt").DefaultCellStyle.BackColor = Color.WhiteSmoke

            .Columns("balqty").Width = 65
            .Columns("balqty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("balqty").ReadOnly = True
            .Columns("balqty").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("balrate").Width = 65
            .Columns("balrate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("balrate").ReadOnly = True
            .Columns("balrate").DefaultCellStyle.BackColor = Color.WhiteSmoke
            .Columns("balamnt").Width = 65
            .Columns("balamnt").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns("balamnt").ReadOnly = True
            .Columns("balamnt").DefaultCellStyle.BackColor = Color.WhiteSmoke
        End With

        ' Debit total minus credit total is the closing quantity, which equals the last row's
        ' BalQty.
        tclose.Text = Val(ttrdr.Text) - Val(ttrcr.Text)
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Steps back to the nearest lower item code that has stock transactions in the listed
    ''' branches, then reloads the ledger.
    ''' </summary>
    Private Sub BBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BBack.Click
        Dim dt As Data.DataTable
        mQuery = "Select max(itemcode) as itemcode "
        mQuery = mQuery & "from ictran" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) and stcktran>=1 "
        ' Codes are compared as strings, so their order follows the database's text ordering, not
        ' their numeric value.
        mQuery = mQuery & "and itemcode<'" & SqlStr(itemcdfm.Text) & "' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and brancode in(" & sbranlist & ") "
        End If

        ' At the lowest code, MAX over no rows is NULL, so the item code becomes empty and the
        ' ledger shows no rows.
        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm.Text = IIf(IsDBNull(dt.Rows(0)("itemcode")), "", dt.Rows(0)("itemcode"))
        End If

        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & SqlStr(itemcdfm.Text) & "' "

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        ' If no item row matches, the description box keeps its previous text.
        If dt.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dt.Rows(0)("itemdesc")), "", dt.Rows(0)("itemdesc"))
        End If

        Call ShowLedger()
    End Sub
    ''' <summary>
    ''' Steps forward to the nearest higher item code with stock transactions in the listed
    ''' branches. Past the last code, the item code becomes empty.
    ''' </summary>
    Private Sub BForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BForward.Click
        Dim dt As Data.DataTable
        mQuery = "Select min(itemcode) as itemcode "
        mQuery = mQuery & "from ictran" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) and stcktran>=1 "
        mQuery = mQuery & "and itemcode>'" & SqlStr(itemcdfm.Text) & "' "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and brancode in(" & sbranlist & ") "
        End If

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm.Text = IIf(IsDBNull(dt.Rows(0)("itemcode")), "", dt.Rows(0)("itemcode"))
        End If

        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & SqlStr(itemcdfm.Text) & "' "

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dt.Rows(0)("itemdesc")), "", dt.Rows(0)("itemdesc"))
        End If

        Call ShowLedger()
    End Sub
    ''' <summary>
    ''' Takes the lowest code from the item master, with no branch or transaction filter. It can
    ''' therefore land on an item with no ledger rows, unlike the other navigation buttons.
    ''' </summary>
    Private Sub BFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BFirst.Click
        Dim dt As Data.DataTable
        mQuery = "Select min(itemcode) as itemcode from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm.Text = IIf(IsDBNull(dt.Rows(0)("itemcode")), "", dt.Rows(0)("itemcode"))
        End If

        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & SqlStr(itemcdfm.Text) & "' "

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dt.Rows(0)("itemdesc")), "", dt.Rows(0)("itemdesc"))
        End If

        Call ShowLedger()
    End Sub
    ''' <summary>
    ''' Takes the highest code among stock transactions in the listed branches. If none exist, the
    ''' item code becomes empty.
    ''' </summary>
    Private Sub BLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BLast.Click
        Dim dt As Data.DataTable
        mQuery = "Select max(itemcode) as itemcode "
        mQuery = mQuery & "from ictran" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) and stcktran>=1 "
        If Len(Trim(sbranlist)) > 0 Then
            mQuery = mQuery & "and brancode in(" & sbranlist & ") "
        End If

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm.Text = IIf(IsDBNull(dt.Rows(0)("itemcode")), "", dt.Rows(0)("itemcode"))
        End If

        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & SqlStr(itemcdfm.Text) & "' "

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dt.Rows(0)("itemdesc")), "", dt.Rows(0)("itemdesc"))
        End If

        Call ShowLedger()
    End Sub
    ''' <summary>
    ''' Refreshes the description when focus leaves the code box. The ledger is not reloaded.
    ''' </summary>
    Private Sub itemcdfm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles itemcdfm.LostFocus
        Dim dt As Data.DataTable
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & SqlStr(itemcdfm.Text) & "' "

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dt.Rows(0)("itemdesc")), "", dt.Rows(0)("itemdesc"))
        End If
    End Sub
    ''' <summary>
    ''' Runs one database lookup per text change, including every keystroke and every programmatic
    ''' assignment to itemcdfm.Text.
    ''' </summary>
    Private Sub itemcdfm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles itemcdfm.TextChanged
        Dim dt As Data.DataTable
        mQuery = "Select itemcode,itemdesc from icitems" & sYearTag & " "
        mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
        mQuery = mQuery & "and itemcode='" & SqlStr(itemcdfm.Text) & "' "

        dt = getdata(dsnCompType, dsnCompStr, mQuery)
        If dt.Rows.Count >= 1 Then
            itemcdfm_desc.Text = IIf(IsDBNull(dt.Rows(0)("itemdesc")), "", dt.Rows(0)("itemdesc"))
        End If
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExt.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Puts the cursor back in case the form is disposed while a query has the busy cursor showing.
    ''' </summary>
    Private Sub ICValuManual_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub itemcdfm_desc_TextChanged(sender As System.Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Offers a save dialog for the grid's contents and hands the chosen path to ExportToCsV. The
    ''' default name is the form name with .xls appended.
    ''' </summary>
    Private Sub ExportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DataGridView1.Rows.Count <= 0 Then
            MsgBox("No Data Exist to Export!")
            Exit Sub
        End If
        Dim svdlg As New SaveFileDialog
        svdlg.Filter = "Excel Documents (*.xls)|*.xls"
        svdlg.FileName = Trim(Me.Name) & ".xls"
        If svdlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ExportToCsV(DataGridView1, svdlg.FileName)
        End If
    End Sub

    Private Sub ExitToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' ClearSelected removes only the highlight. The loop then ticks every branch.
    ''' </summary>
    Private Sub BranAll_Click(sender As System.Object, e As System.EventArgs) Handles BranAll.Click
        BranchList.ClearSelected()
        Dim i As Integer
        For i = 0 To BranchList.Items.Count - 1
            BranchList.SetItemCheckState(i, CheckState.Checked)
        Next
    End Sub

    ''' <summary>
    ''' Restores the initial state, with only the user's own branch ticked and every other branch
    ''' unticked.
    ''' </summary>
    Private Sub BranDefault_Click(sender As System.Object, e As System.EventArgs) Handles BranDefault.Click
        BranchList.ClearSelected()
        Dim i As Integer
        For i = 0 To BranchList.Items.Count - 1
            BranchList.SelectedItem = i
            ' The branch code is read as in the list built in cmdShowReport.
            If Val(Split(BranchList.Items(i).ToString, " - ")(0)) = sBranCode Then
                BranchList.SetItemCheckState(i, CheckState.Checked)
            Else
                BranchList.SetItemCheckState(i, CheckState.Unchecked)
            End If
        Next
    End Sub

    ''' <summary>
    ''' After confirmation, writes each transaction row's current rate to ictran, regenerates its
    ''' links and reloads the ledger. Every row with a tranno is written, whether or not it was
    ''' edited.
    ''' </summary>
    Private Sub cmdSav_Click(sender As System.Object, e As System.EventArgs) Handles cmdSav.Click
        Dim dAnswer As MsgBoxResult
        dAnswer = MsgBox("Are You Sure, Save above changes ?", MsgBoxStyle.YesNo, "Question")
        If dAnswer = vbYes Then
            Dim rowx As Integer
            Dim drrate As Decimal
            Dim vochtype As String
            Dim vochno As String
            Dim brancode As Integer
            Dim tranno As Decimal

            With DataGridView1
                ' The grid rows are read in display order. The values reflect any edits made since
                ' ShowLedger last ran.
                For rowx = 0 To .RowCount - 1
                    drrate = 0
                    vochtype = ""
                    vochno = ""
                    brancode = 0
                    tranno = 0
                    If IsDBNull(.Rows(rowx).Cells("brancode").Value) Then
                    Else
                        brancode = Val(.Rows(rowx).Cells("brancode").Value)
                    End If
                    If IsDBNull(.Rows(rowx).Cells("vochtype").Value) Then
                    Else
                        vochtype = Trim(.Rows(rowx).Cells("vochtype").Value)
                    End If
                    If IsDBNull(.Rows(rowx).Cells("vochno").Value) Then
                    Else
                        vochno = Trim(.Rows(rowx).Cells("vochno").Value)
                    End If
                    If IsDBNull(.Rows(rowx).Cells("tranno").Value) Then
                    Else
                        tranno = Val(.Rows(rowx).Cells("tranno").Value)
                    End If
                    If IsDBNull(.Rows(rowx).Cells("drrate").Value) Then
                    Else
                        drrate = Val(.Rows(rowx).Cells("drrate").Value)
                    End If
                    ' The query leaves crrate at 0 on debit rows and drrate at 0 on credit rows,
                    ' so the sum is the single rate of that row.
                    If IsDBNull(.Rows(rowx).Cells("crrate").Value) Then
                    Else
                        drrate = drrate + Val(.Rows(rowx).Cells("crrate").Value)
                    End If

                    ' Opening rows carry tranno 0 and are skipped, so changing their rate only
                    ' affects the on-screen balances.
                    If tranno <> 0 Then
                        mQuery = "update ictran" & sYearTag & " set calccost=1,costrate=" & drrate & ","
                        ' The stored cost is rounded to whole units, while the grid rounds to 2
                        ' places. For example, 12 at 3.4 shows 40.8 in the grid but saves 41.
                        mQuery = mQuery & "costamnt=round(abs(isnull(qty,0))*" & drrate & ",0) where "
                        mQuery = mQuery & "brancode=" & brancode & " and vochtype='" & SqlStr(vochtype) & "' "
                        mQuery = mQuery & "and vochno='" & SqlStr(vochno) & "' and tranno=" & tranno & " and itemcode='" & SqlStr(itemcdfm.Text) & "' "

                        ' The first failed update stops the loop. Rows already written stay
                        ' written, and the ledger is not reloaded.
                        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                        If Len(Trim(mErrMessage)) > 0 Then
                            MsgBox(mErrMessage)
                            Exit Sub
                        End If

                        ' An inter-branch transfer's links are made as INT_ADD on its receipt
                        ' and INT_LESS on its issue.
                        If vochtype = "INT" Then
                            vochtype = IIf(Val(.Rows(rowx).Cells("drqty").Value) <> 0, "INT_ADD", "INT_LESS")
                        End If
                        ' The links are regenerated once per updated row, so a voucher with
                        ' several lines for this item is regenerated once for each of those lines.
                        Call GenrGLLink(brancode, vochtype, vochno)
                    End If
                Next
            End With
            ' Reloads from the database so the grid shows the stored, whole-unit costs and
            ' balances.
            Call ShowLedger()
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a cell in column index 3 of a data row opens the voucher that produced that
    ''' row.
    ''' </summary>
    Private Sub DataGridView1_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        If DataGridView1.RowCount > 0 Then
            If e.RowIndex >= 0 And e.ColumnIndex = 3 Then
                Dim brancode As Decimal
                Dim vochtype As String = ""
                Dim vochno As String = ""
                brancode = 0

                ' A cell that cannot be read, such as a NULL vochtype, leaves its default of 0 or
                ' an empty string.
                On Error Resume Next
                With DataGridView1
                    brancode = Val(.Rows(e.RowIndex).Cells("brancode").Value)
                    vochtype = .Rows(e.RowIndex).Cells("vochtype").Value
                    vochno = .Rows(e.RowIndex).Cells("vochno").Value
                End With
                On Error GoTo 0

                Call ShowSourceDoc(brancode, vochtype, vochno)
            End If
        End If
    End Sub

    ''' <summary>
    ''' After a rate edit, recomputes amounts and running balances from the edited row to the end.
    ''' Rows above it are left as they are.
    ''' </summary>
    Private Sub DataGridView1_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        If DataGridView1.RowCount > 0 Then
            Dim dblBalQty As Decimal
            Dim dblBalance As Decimal
            dblBalQty = 0
            dblBalance = 0
            ' The running totals resume from the previous row's balances. The first row starts
            ' from zero.
            If e.RowIndex > 0 Then
                dblBalQty = Val(DataGridView1.Rows(e.RowIndex - 1).Cells("balqty").Value)
                dblBalance = Val(DataGridView1.Rows(e.RowIndex - 1).Cells("balamnt").Value)
            End If
            Dim rowx As Integer
            ' Every later row is recomputed, because each row's balance builds on the one before
            ' it.
            For rowx = e.RowIndex To DataGridView1.RowCount - 1
                If IsDBNull(DataGridView1.Rows(rowx).Cells("drqty").Value) Then
                Else
                    If IsDBNull(DataGridView1.Rows(rowx).Cells("drrate").Value) Or (Val(DataGridView1.Rows(rowx).Cells("tranno").Value) = 0 And Val(DataGridView1.Rows(rowx).Cells("drrate").Value) = 0) Then
                    Else
                        ' Amount is quantity times rate, rounded to 2 places. Example: 12 at 3.375
                        ' gives 40.5. An opening row (tranno 0) whose rate is still 0 keeps its amount.
                        DataGridView1.Rows(rowx).Cells("dramnt").Value = Math.Round(Val(DataGridView1.Rows(rowx).Cells("drqty").Value) * Val(DataGridView1.Rows(rowx).Cells("drrate").Value), 2)
                    End If
                End If
                ' An issue amount is always rebuilt from quantity and rate, rounded to 2 places.
                ' For example, 5 at 2.125 gives 10.63.
                If IsDBNull(DataGridView1.Rows(rowx).Cells("crqty").Value) Then
                Else
                    If IsDBNull(DataGridView1.Rows(rowx).Cells("crrate").Value) Then
                    Else
                        DataGridView1.Rows(rowx).Cells("cramnt").Value = Math.Round(Val(DataGridView1.Rows(rowx).Cells("crqty").Value) * Val(DataGridView1.Rows(rowx).Cells("crrate").Value), 2)
                    End If
                End If

                ' These are the same running sums as in ShowLedger, but they use the amounts just
                ' recalculated.
                If IsDBNull(DataGridView1.Rows(rowx).Cells("drqty").Value) Then
                Else
                    dblBalQty += Val(DataGridView1.Rows(rowx).Cells("drqty").Value)
                End If
                If IsDBNull(DataGridView1.Rows(rowx).Cells("crqty").Value) Then
                Else
                    dblBalQty -= Val(DataGridView1.Rows(rowx).Cells("crqty").Value)
                End If
                If IsDBNull(DataGridView1.Rows(rowx).Cells("dramnt").Value) Then
                Else
                    dblBalance += Val(DataGridView1.Rows(rowx).Cells("dramnt").Value)
                End If
                If IsDBNull(DataGridView1.Rows(rowx).Cells("cramnt").Value) Then
                Else
                    dblBalance -= Val(DataGridView1.Rows(rowx).Cells("cramnt").Value)
                End If

                DataGridView1.Rows(rowx).Cells("balqty").Value = dblBalQty
                DataGridView1.Rows(rowx).Cells("balamnt").Value = dblBalance
                ' calcDiv of the new running amount and quantity gives the rate, rounded to 4
                ' places as in ShowLedger.
                DataGridView1.Rows(rowx).Cells("balrate").Value = Math.Round(calcDiv(dblBalance, dblBalQty), 4)
            Next
        End If
    End Sub

    Private Sub DataGridView1_UserDeletedRow(sender As Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.UserDeletedRow
    End Sub

    Private Sub DataGridView1_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

    End Sub

    ''' <summary>
    ''' Builds the report HTML under a busy cursor, then shows it modally in a browser control.
    ''' </summary>
    Private Sub cmdPrnt_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrnt.Click
        Me.Cursor = Cursors.AppStarting
        Dim strPrint As String = ConvertToHtmlFile()
        Me.Cursor = Cursors.Default

        Dim dprt As New ShowHTMLRpt
        With dprt
            .WebBrowser1.DocumentText = strPrint
            .ShowDialog()
        End With
    End Sub
    ''' <summary>
    ''' Renders the grid as an HTML table, with a heading for the company and the period and a
    ''' totals row taken from the total boxes.
    ''' </summary>
    Private Function ConvertToHtmlFile() As String
        Dim sBuilder As New System.Text.StringBuilder
        sBuilder.Append("<html xmlns='http://www.w3.org/1999/xhtml'>")
        sBuilder.Append("<head>")
        sBuilder.Append("<title>")
        sBuilder.Append("</title>")
        sBuilder.Append("<style>")
        sBuilder.Append("p.ex1 {")
        sBuilder.Append("padding-bottom: 25px;")
        sBuilder.Append("}")
        sBuilder.Append("</style>")
        sBuilder.Append("</head>")
        sBuilder.Append("<body>")

        'Body
        sBuilder.Append("<br />")
        ' scompnameprint goes into the page as raw text, with no HTML encoding.
        sBuilder.Append("<center><h1>" & scompnameprint & "</center></h1>")
        sBuilder.Append("<center><h3>Stock Valuation</center></h3>")
        sBuilder.Append("<center><h3>For the period : " & Format(datefm.Value, sDTDefaultFMT) & " - " & Format(dateto.Value, sDTDefaultFMT) & "</center></h3>")
        sBuilder.Append("<br />")

        sBuilder.Append("<p class='ex1'>")
        sBuilder.Append("<table width='100%' align='center' border='1px' cellpadding='5' cellspacing='0' ")
        sBuilder.Append("style='border: solid 1px blue; font-size: x-small;'>")

        'Header
        sBuilder.Append("<tr align='center' valign='top'>")
        'header 1
        Dim x1 As Integer
        ' Hidden columns are left out of both the header and the detail rows, so the two stay
        ' aligned.
        For x1 = 0 To DataGridView1.Columns.Count - 1
            If DataGridView1.Columns(x1).Visible = True Then
                sBuilder.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
                sBuilder.Append(DataGridView1.Columns(x1).HeaderText)
                sBuilder.Append("</td>")
            End If
        Next
        sBuilder.Append("</tr>")
        'Detail 1
        Dim i1 As Integer
        Dim j1 As Integer
        ' There is one table row per grid row. Since adding rows is disabled, no blank new row is
        ' printed.
        For i1 = 0 To DataGridView1.Rows.Count - 1
            sBuilder.Append("<tr align='left' valign='top'>")
            For j1 = 0 To DataGridView1.Columns.Count - 1
                If DataGridView1.Columns(j1).Visible = True Then
                    ' Any column whose name contains DATE is printed as day-month-year, whatever
                    ' the grid shows.
                    If DataGridView1.Columns(j1).Name.ToUpper.Contains("DATE") = True Then
                        sBuilder.Append("<td align='center' valign='top' style='border: solid 1px blue;'>")
                        If IsDBNull(DataGridView1.Rows(i1).Cells(j1).Value) Then
                            sBuilder.Append("&nbsp")
                        Else
                            If Len(Trim(DataGridView1.Rows(i1).Cells(j1).Value)) <= 0 Then
                                sBuilder.Append("&nbsp")
                            Else
                                sBuilder.Append(Format(DataGridView1.Rows(i1).Cells(j1).Value, "dd-MM-yyyy"))
                            End If
                        End If
                        sBuilder.Append("</td>")
                    ElseIf DataGridView1.Columns(j1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight Then
                        sBuilder.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")

                        If IsDBNull(DataGridView1.Rows(i1).Cells(j1).Value) Then
                            sBuilder.Append("&nbsp")
                        Else
                            If Len(Trim(DataGridView1.Rows(i1).Cells(j1).Value)) <= 0 Then
                                sBuilder.Append("&nbsp")
                            Else
                                sBuilder.Append(DataGridView1.Rows(i1).Cells(j1).Value)
                            End If
                        End If
                        sBuilder.Append("</td>")
                    Else
                        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
                        If IsDBNull(DataGridView1.Rows(i1).Cells(j1).Value) Then
                            sBuilder.Append("&nbsp")
                        Else
                            If Len(Trim(DataGridView1.Rows(i1).Cells(j1).Value)) <= 0 Then
                                sBuilder.Append("&nbsp")
                            Else
                                sBuilder.Append(DataGridView1.Rows(i1).Cells(j1).Value)
                            End If
                        End If
                        sBuilder.Append("</td>")
                    End If
                End If
            Next
            sBuilder.Append("</tr>")
        Next

        ' The totals row has the grid's sixteen cells: the quantity in, the quantity out and the
        ' closing quantity stand under drqty, crqty and balqty.
        sBuilder.Append("<tr align='center' valign='top'>")

        ' These fixed cells line up under the right columns only while every grid column stays
        ' visible and in the query's order.
        sBuilder.Append("<td align='right' valign='top' style='border: solid 1px blue;'>")
        sBuilder.Append("</td>")
        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sBuilder.Append("</td>")
        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sBuilder.Append("</td>")
        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sBuilder.Append("</td>")
        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'></td><td align='left' valign='top' style='border: solid 1px blue;'></td>")
        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sBuilder.Append("Total : ")
        sBuilder.Append("</td>")
        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'>")
        sBuilder.Append(ttrdr.Text)
        sBuilder.Append("</td>")

        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'></td><td align='left' valign='top' style='border: solid 1px blue;'></td>")
        sBuilder.Append("<td align='center' valign='top' style='border: solid 1px black;'>")
        sBuilder.Append(ttrcr.Text)
        sBuilder.Append("</td>")

        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'></td><td align='left' valign='top' style='border: solid 1px blue;'></td>")
        sBuilder.Append("<td align='right' valign='top' style='border: solid 1px black;'>")
        sBuilder.Append(tclose.Text)
        sBuilder.Append("</td>")
        sBuilder.Append("<td align='left' valign='top' style='border: solid 1px blue;'></td><td align='left' valign='top' style='border: solid 1px blue;'></td>")
        sBuilder.Append("</tr>")

        sBuilder.Append("</table>")
        sBuilder.Append("</p>")

        sBuilder.Append("</body>")
        sBuilder.Append("</html>")
        Return sBuilder.ToString
    End Function

End Class
