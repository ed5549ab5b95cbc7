' One test a job, through MAINCLASS as the host opens the screen, then the rules the jobs rest on.
Module Tests
    Public Sub CallObjectReturnsTheConnectionErrorAndStillOpens()
        Dim before As Integer = Application.OpenForms.Count
        ' The connection string cannot connect. CallObject still opens the form and returns the
        ' error text.
        Dim result As String = CStr(New MAINCLASS().CallObject(Para(connection:="Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=1;Database=none;")))
        If result = "" Then Throw New Exception("no error returned")
        Expect(before + 1, Application.OpenForms.Count, "forms open")
        Expect("ICValuManual", Application.OpenForms(before).Name, "form")
    End Sub

    Public Sub CallFormTakesTitleBranchesAndDatesFromTheDatabase()
        Reset()
        Dim frm As ICValuManual = OpenForm(bid:="2")
        ' The title is made from the menu description, the company name and the user.
        Expect("Stock Valuation @ Test Traders (admin) Ver. ", frm.Text, "title")
        Expect("1 - Main|2 - North", String.Join("|", frm.BranchList.Items.Cast(Of Object)), "branches")
        ' Only the branch given as BID starts checked.
        Expect("2 - North", String.Join("|", frm.BranchList.CheckedItems.Cast(Of Object)), "checked")
        Expect(True, frm.BranchList.Visible And frm.BranAll.Visible And frm.BranDefault.Visible, "list shown")
        Expect("2026-01-01 2026-12-31", frm.datefm.Value.ToString("yyyy-MM-dd") & " " & frm.dateto.Value.ToString("yyyy-MM-dd"), "dates")
        frm.Close()
        Sql("delete from adbranch where brancode=2")
        frm = OpenForm()
        ' With a single branch, the branch list and its two buttons are hidden.
        Expect(False, frm.BranchList.Visible Or frm.BranAll.Visible Or frm.BranDefault.Visible, "list shown with one branch")
    End Sub

    Public Sub ShowGivesTheLedgerAndKeepsTheDates()
        Reset()
        Dim frm As ICValuManual = OpenForm()
        ' The changed start date is expected back after reopening, which shows it was saved.
        frm.datefm.Value = #1/15/2026#
        ShowItem(frm, "A100")
        Dim g As DataGridView = frm.DataGridView1
        Dim lines As New List(Of String)
        For r As Integer = 0 To g.RowCount - 1
            lines.Add(String.Join(" ", g.Rows(r).Cells("rowid").Value, CDate(g.Rows(r).Cells("vochdate").Value).ToString("MM-dd"),
                g.Rows(r).Cells("vochno").Value, Num(g, r, "drqty"), Num(g, r, "dramnt"), Num(g, r, "crqty"), Num(g, r, "cramnt"),
                Num(g, r, "balqty"), Num(g, r, "balamnt"), Num(g, r, "balrate")))
        Next
        ' Each balrate is balamnt / balqty: 1000 / 100 = 10 and 1500 / 120 = 12.5. S001 issues 45
        ' at 12.5 = 562.5, which leaves 75 in stock worth 937.5.
        Expect("1 01-15 OPENING 100 1000 0 0 100 1000 10|2 02-01 P002 20 500 0 0 120 1500 12.5|3 03-01 S001 0 0 45 562.5 75 937.5 12.5",
               String.Join("|", lines), "ledger")
        ' Receipts 100 + 20 = 120, issues 45, closing 120 - 45 = 75.
        Expect("120 45 75", frm.ttrdr.Text & " " & frm.ttrcr.Text & " " & frm.tclose.Text, "totals")
        Expect("Apple", frm.itemcdfm_desc.Text, "description")
        frm.Close()
        frm = OpenForm()
        Expect("2026-01-15", frm.datefm.Value.ToString("yyyy-MM-dd"), "saved date from")
    End Sub

    Public Sub ShowWithoutBranchOrItem()
        Reset()
        Dim frm As ICValuManual = OpenForm()
        frm.BranchList.SetItemChecked(0, False)
        frm.itemcdfm.Text = "A100"
        ' With no branch checked, the message appears and the grid stays empty.
        Expect("Invalid Branch Selection!", String.Join("|", Dialogs(Sub() frm.cmdShowReport.PerformClick())), "message")
        Expect(0, frm.DataGridView1.RowCount, "ledger rows")
        ' Item A050 has stock only in branch 2, so branch 1 alone starts from A100.
        frm.BranchList.SetItemChecked(0, True)
        ' An empty item code makes Show pick the lowest item code that has stock in the checked
        ' branches.
        ShowItem(frm, "")
        Expect("A100 Apple 3", frm.itemcdfm.Text & " " & frm.itemcdfm_desc.Text & " " & frm.DataGridView1.RowCount, "lowest item")
        ' A branch code of two digits filters on the whole code.
        Sql("insert into adbranch values (10, 'Ten'); insert into ictran (brancode, vochtype, vochno, vochdate, tranno, itemcode, locacode, qty, drcrsign, stcktran, costamnt) values (10, 'PUR', 'P010', '2026-03-01', 1, 'A100', 'L1', 3, 1, 1, 6)")
        frm = OpenForm()
        frm.BranchList.SetItemChecked(0, False)
        ' The list runs 1, 2, 10, so index 2 is branch 10. Only P010 may appear, not branch 1's
        ' rows.
        frm.BranchList.SetItemChecked(2, True)
        ShowItem(frm, "A100")
        Expect("P010", String.Join("|", frm.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("vochno").Value)), "branch 10 ledger")
    End Sub

    Public Sub NavigationMovesThroughItemsWithStock()
        Reset()
        Dim frm As ICValuManual = ShowItem(OpenForm(), "A100")
        Dim seen As New List(Of String)
        ' Forward goes A100 to C300 to G500, Back returns to C300, First gives A100 and Last gives
        ' G500. B200 is never reached.
        For Each b As Button In {frm.BForward, frm.BForward, frm.BBack, frm.BFirst, frm.BLast}
            b.PerformClick()
            seen.Add(frm.itemcdfm.Text & " " & frm.itemcdfm_desc.Text & " " & frm.DataGridView1.RowCount & " " & frm.tclose.Text)
        Next
        Expect("C300 Cherry 1 1|G500 Goods 6 0|C300 Cherry 1 1|A100 Apple 3 75|G500 Goods 6 0", String.Join("|", seen), "items")
    End Sub

    Public Sub ItemLookupFillsCodeAndDescription()
        Reset()
        Dim frm As ICValuManual = OpenForm()
        Dim listed As String = ""
        Dim pick As Func(Of Form, String) = Function(h)
                                                Dim g As DataGridView = h.Controls.OfType(Of DataGridView).First
                                                listed = String.Join(",", g.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("itemcode").Value))
                                                ' The arguments are column 1 and row 1, so the
                                                ' second listed item, B200, is picked.
                                                Invoke(g, "OnCellDoubleClick", New DataGridViewCellEventArgs(1, 1))
                                                Return h.Text
                                            End Function
        Expect("Help : Item Code", String.Join("|", Dialogs(Sub() frm.h_itemcdfm.PerformClick(), handle:=pick)), "pick list")
        Expect("A100,B200,C300,G500", listed, "items listed")
        Expect("B200 Banana", frm.itemcdfm.Text & " " & frm.itemcdfm_desc.Text, "chosen")
        ' F2 opens the same list; closing it without a choice keeps the code.
        Dialogs(Sub() Invoke(frm.itemcdfm, "OnKeyDown", New KeyEventArgs(Keys.F2)))
        Expect("B200 Banana", frm.itemcdfm.Text & " " & frm.itemcdfm_desc.Text, "after F2 and close")
        frm.itemcdfm.Text = "C300"
        Expect("Cherry", frm.itemcdfm_desc.Text, "typed code")
    End Sub

    Public Sub RateEditRecomputesAmountAndBalances()
        Reset()
        Dim frm As ICValuManual = ShowItem(OpenForm(), "A100")
        Dim g As DataGridView = frm.DataGridView1
        ' A rate typed on the opening row's issue side leaves the opening amount as it is.
        EditCell(g, 0, "crrate", "5")
        EditCell(g, 1, "drrate", "30")
        EditCell(g, 2, "crrate", "20")
        Expect("1000 1000 10|600 1600 13.3333|900 700 9.3333", String.Join("|", Enumerable.Range(0, 3).Select(
            Function(r) Num(g, r, If(r = 2, "cramnt", "dramnt")) & " " & Num(g, r, "balamnt") & " " & Num(g, r, "balrate"))), "rows")
    End Sub

    Public Sub SaveWritesRatesAndRebuildsGLLinks()
        Reset()
        Dim frm As ICValuManual = ShowItem(OpenForm(), "A100")
        EditCell(frm.DataGridView1, 1, "drrate", "30")
        Expect("Are You Sure, Save above changes ?", String.Join("|", Dialogs(Sub() frm.cmdSav.PerformClick(), DialogResult.No)), "question")
        ' After No, nothing is written: calccost stays 0, the rate 25 and amount 500 stand, and
        ' the link still has OLD.
        Expect("0 25 500 OLD", String.Join(" ", Rows("select isnull(calccost,0),costrate,costamnt from ictran where vochno='P002'").Rows(0).ItemArray.Select(Function(x) CDec(x).ToString("0.##"))) & " " &
               Rows("select dracctcode from gltranlink where vochno='P002'").Rows(0)(0), "after No")
        Expect("Are You Sure, Save above changes ?", String.Join("|", Dialogs(Sub() frm.cmdSav.PerformClick())), "question")
        ' The opening row (P001, before the period) is not written; amounts are saved in whole units.
        Expect("1 12.5 563|1 30 600|0 10 1000", String.Join("|", Rows("select isnull(calccost,0),costrate,costamnt from ictran where vochno in ('P001','P002','S001') order by vochno desc").Rows.Cast(Of DataRow).Select(
            Function(r) String.Join(" ", r.ItemArray.Select(Function(x) CDec(x).ToString("0.##"))))), "ictran")
        ' After Yes, P002's links are rebuilt, and OLD is replaced by PURC01.
        Expect("1 PURC01 VEND01 500|101 CART01 VEND01 4", String.Join("|", Rows("select tranno,dracctcode,cracctcode,dramount from gltranlink where vochno='P002' order by tranno").Rows.Cast(Of DataRow).Select(
            Function(r) String.Join(" ", r(0), r(1), r(2), CDec(r(3)).ToString("0.##")))), "links")
        Expect("600 1600", Num(frm.DataGridView1, 1, "dramnt") & " " & Num(frm.DataGridView1, 1, "balamnt"), "ledger reloaded")
        ' G500 has a line of each stock voucher type; the transfer's issue keeps its INT_LESS link.
        GenrGLLink(1, "INT_LESS", "N001")
        ShowItem(frm, "G500")
        Expect("Are You Sure, Save above changes ?", String.Join("|", Dialogs(Sub() frm.cmdSav.PerformClick())), "G500 question")
        Expect("1 TRF01 SALE01", String.Join("|", Rows("select tranno,dracctcode,cracctcode from gltranlink where vochno='N001'").Rows.Cast(Of DataRow).Select(
            Function(r) String.Join(" ", r.ItemArray))), "transfer links")
    End Sub

    Public Sub PrintOpensTheReportWithTheLedger()
        Reset()
        Dim frm As ICValuManual = ShowItem(OpenForm(), "A100")
        Expect("ShowHTMLRpt", String.Join("|", Dialogs(Sub() frm.cmdPrnt.PerformClick())), "dialog")
        ' Mono's WebBrowser keeps no text, so the HTML is read from the function that Print hands it from.
        Dim html As String = CStr(Invoke(frm, "ConvertToHtmlFile"))
        For Each part As String In {"<h1>TEST TRADERS LTD</center>", "For the period : 01/01/2026 - 31/12/2026", ">S.No.</td>", ">P002</td>",
                                    ">01-02-2026</td>", "Total : </td><td align='left' valign='top' style='border: solid 1px blue;'>120</td>", ">45</td>", ">75</td>"}
            If Not html.Contains(part) Then Throw New Exception("report lacks " & part)
        Next
    End Sub

    Public Sub DoubleClickOnTheTypeOpensTheSourceDocument()
        Reset()
        Dim frm As ICValuManual = ShowItem(OpenForm(), "A100")
        ' click takes the row first and the column second, the reverse of
        ' DataGridViewCellEventArgs. The handler records the shared settings as they stand when
        ' the source document's form opens.
        Dim click As Func(Of Integer, Integer, String) = Function(row, col) String.Join("|", Dialogs(
            Sub() Invoke(frm.DataGridView1, "OnCellDoubleClick", New DataGridViewCellEventArgs(col, row)),
            handle:=Function(f)
                        f.Close()
                        Return f.Name & " " & sLinkDoc & " " & sAccess & " " & sMenudesc
                    End Function))
        ' Column 3 holds the voucher type. As admin, the purchase opens with its voucher number as
        ' the linked document.
        Expect("ICValuManual P002 11111 Purchase", click(1, 3), "admin, PUR")
        Expect("", click(1, 2), "other column")
        Expect("", click(0, 3), "opening row: no menu")
        frm.Close()
        frm = ShowItem(OpenForm(uid:="clerk"), "A100")
        ' The clerk gets no form for the purchase row but does for the sales row, with access
        ' 00001.
        Expect("", click(1, 3), "clerk, PUR menu without alowview")
        Expect("ICValuManual S001 00001 Sales", click(2, 3), "clerk, SLS")
    End Sub

    Public Sub BranchButtonsCheckAllOrTheDefault()
        Reset()
        Dim frm As ICValuManual = OpenForm(bid:="2")
        frm.BranAll.PerformClick()
        Expect(2, frm.BranchList.CheckedItems.Count, "all")
        frm.BranchList.SetItemChecked(1, False)
        frm.BranDefault.PerformClick()
        Expect("2 - North", String.Join("|", frm.BranchList.CheckedItems.Cast(Of Object)), "default")
        Sql("insert into adbranch values (10, 'Ten')")
        frm = OpenForm()
        frm.BranAll.PerformClick()
        frm.BranDefault.PerformClick()
        ' The default button checks branch 1 alone, even though branch 10's code also begins with
        ' 1.
        Expect("1 - Main", String.Join("|", frm.BranchList.CheckedItems.Cast(Of Object)), "default beside branch 10")
    End Sub

    Public Sub LinkedDocumentShowsItsLedgerAtOnce()
        Reset()
        ' sbranlist is module state, so it is cleared of values left by earlier tests.
        sbranlist = ""
        Dim frm As ICValuManual = OpenForm(linkdoc:="A100")
        ' The linked item's ledger is loaded without a Show click: 4 rows, with receipts totalling
        ' 130.
        Expect("A100 4 130", frm.itemcdfm.Text & " " & frm.DataGridView1.RowCount & " " & frm.ttrdr.Text, "ledger")
    End Sub

    ' Keys go through the form's message loop, so the form is shown as the host shows it, with
    ' ShowDialog; SendKeys needs a window manager to make the form active.
    Public Sub EnterMovesOnAsTabAndCloseCloses()
        Reset()
        Dim frm As ICValuManual = CType(New MAINCLASS().CallForm(Para()), ICValuManual)
        Dim keys As New Queue(Of String)({"{TAB}", "{ENTER}"})
        Dim focused As New List(Of String)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               ' Tick 1 sends TAB and records nothing. Tick 2 records the control
                               ' reached by Tab and sends ENTER. Tick 3 records the control
                               ' reached by Enter and clicks Close, which ends ShowDialog.
                               If keys.Count < 2 Then
                                   focused.Add(frm.ActiveControl.Name)
                               End If
                               If keys.Count = 0 Then
                                   frm.cmdExt.PerformClick()
                               Else
                                   ' Focus returns to itemcdfm before each key, so Tab and Enter
                                   ' start from the same control.
                                   frm.itemcdfm.Focus()
                                   SendKeys.Send(keys.Dequeue)
                               End If
                           End Sub
        t.Start()
        frm.ShowDialog()
        t.Dispose()
        Expect(focused(0), focused(1), "control after Enter, as after Tab")
        If focused(0) = "itemcdfm" Then Throw New Exception("Tab did not move on")
        Expect(False, frm.Visible, "shown after Close")
    End Sub

    ' Each voucher type's given SQL, run as the Save runs it: "tranno dr cr dramount cramount" of
    ' each gltranlink row, after any message box the code shows.
    Public Sub GenrGLLinkBuildsTheLinksOfEachVoucherType()
        Reset()
        ' The screen is opened once, as the host does, before GenrGLLink is called directly
        ' without a form.
        OpenForm().Close()
        ' Each key is "branch type voucher". Each value is the text of any message boxes, joined
        ' straight onto the link rows without a separator.
        Dim expected As New Dictionary(Of String, String) From {
            {"1 CRV C001", "1 CASH01 CUST01 100 100|2 BANK01 CUST01 50 50|4 ONLN01 CUST01 25 25"},
            {"1 CPV V001", "1 CUST01 CASH01 10 10|3 CUST01 CARD01 5 5"},
            {"1 SLS S001", "1  SALE01 0 900|1 COMM01 SPER01 9 9|101  COMM02 0 5|102 CUST01 CART01 6 6|103 CUST01 PLMB01 7 7|104 CUST01 CARD01 8 8|106 ADJ01 CUST01 2 2| CONS01 PURC01 562.5 562.5| CUST01  900 0"},
            {"1 SRT R001", "1 PURC01 CONS01 25 25|1 SALE01  40 0|1 SPER01 COMM01 1 1|101 CART01 CUST01 2 2|104 ADJ01 CUST01 3 3|106 COMM02 COMM99 1 1|  CUST01 0 40"},
            {"1 PUR P002", "1 PURC01 VEND01 500 500|101 CART01 VEND01 4 4"},
            {"1 PUR P'07", "1 PURC01 VEND01 7 7"},
            {"1 PRT T001", "1 VEND01 PURC01 25 25"},
            {"1 IMP I001", "1  VEND02 0 90|1 PURC01  90 0|2  DUTY01 0 15"},
            {"2 INT_ADD N001", "1 PURC01 TRF01 40 40"},
            {"1 INT_LESS N001", "1 TRF01 SALE01 40 40"},
            {"1 HRPRL H003", "1 410024 EMP01 800 800|1 410024 EMP02 700 700"},
            {"1 DSP D001", "1 CONS01 PURC01 10 10"},
            {"1 RET E001", "1 PURC01 CONS01 12 12"},
            {"1 ADJ J001", "1 CONS01 PURC01 10 10"},
            {"1 HRADV H001", "1 EMP01 CASH01 300 300"},
            {"1 HRLOAN H002", "1 EMP01 CASH01 400 400"}}
        For Each v As KeyValuePair(Of String, String) In expected
            Dim p() As String = v.Key.Split(" "c)
            Dim shown As List(Of String) = Dialogs(Sub() GenrGLLink(CInt(p(0)), p(1), p(2)))
            ' The voucher number's quotes are doubled for the SQL literal; P'07 exercises this.
            Dim links As String = String.Join("|", Rows("select tranno,dracctcode,cracctcode,dramount,cramount from gltranlink where brancode=" & p(0) & " and vochno='" & p(2).Replace("'", "''") &
                "' and iscancel=0 order by tranno,dracctcode,cracctcode").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r(0), r(1), r(2), CDec(r(3)).ToString("0.##"), CDec(r(4)).ToString("0.##"))))
            Expect(v.Value, String.Join("|", shown) & links, v.Key)
        Next
        ' A second run replaces the voucher's links rather than adding to them.
        GenrGLLink(1, "CRV", "C001")
        Expect(3, Rows("select * from gltranlink where vochno='C001'").Rows.Count, "CRV links after a second run")
        GenrGLLink(2, "INT_ADD", "N001")
        Expect(1, Rows("select * from gltranlink where vochno='N001' and brancode=2").Rows.Count, "INT_ADD links after a second run")
    End Sub
End Module
