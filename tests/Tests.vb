' One test a job, through MAINCLASS as the host opens the screen, then the rules the jobs rest on.
Module Tests
    Public Sub CallObjectReturnsTheConnectionErrorAndStillOpens()
        Dim before As Integer = Application.OpenForms.Count
        Dim result As String = CStr(New MAINCLASS().CallObject(Para(connection:="Driver={PostgreSQL Unicode};Server=127.0.0.1;Port=1;Database=none;")))
        If result = "" Then Throw New Exception("no error returned")
        Expect(before + 1, Application.OpenForms.Count, "forms open")
        Expect("ICValuManual", Application.OpenForms(before).Name, "form")
    End Sub

    Public Sub CallFormTakesTitleBranchesAndDatesFromTheDatabase()
        Reset()
        Dim frm As ICValuManual = OpenForm(bid:="2")
        Expect("Stock Valuation @ Test Traders (admin) Ver. ", frm.Text, "title")
        Expect("1 - Main|2 - North", String.Join("|", frm.BranchList.Items.Cast(Of Object)), "branches")
        Expect("2 - North", String.Join("|", frm.BranchList.CheckedItems.Cast(Of Object)), "checked")
        Expect(True, frm.BranchList.Visible And frm.BranAll.Visible And frm.BranDefault.Visible, "list shown")
        Expect("2026-01-01 2026-12-31", frm.datefm.Value.ToString("yyyy-MM-dd") & " " & frm.dateto.Value.ToString("yyyy-MM-dd"), "dates")
        frm.Close()
        Sql("delete from adbranch where brancode=2")
        frm = OpenForm()
        Expect(False, frm.BranchList.Visible Or frm.BranAll.Visible Or frm.BranDefault.Visible, "list shown with one branch")
    End Sub

    Public Sub ShowGivesTheLedgerAndKeepsTheDates()
        Reset()
        Dim frm As ICValuManual = OpenForm()
        frm.datefm.Value = #1/15/2026#
        ShowItem(frm, "A100")
        Dim g As DataGridView = frm.DataGridView1
        Dim lines As New List(Of String)
        For r As Integer = 0 To g.RowCount - 1
            lines.Add(String.Join(" ", g.Rows(r).Cells("rowid").Value, CDate(g.Rows(r).Cells("vochdate").Value).ToString("MM-dd"),
                g.Rows(r).Cells("vochno").Value, Num(g, r, "drqty"), Num(g, r, "dramnt"), Num(g, r, "crqty"), Num(g, r, "cramnt"),
                Num(g, r, "balqty"), Num(g, r, "balamnt"), Num(g, r, "balrate")))
        Next
        Expect("1 01-15 OPENING 100 1000 0 0 100 1000 10|2 02-01 P002 20 500 0 0 120 1500 12.5|3 03-01 S001 0 0 45 562.5 75 937.5 12.5",
               String.Join("|", lines), "ledger")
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
        Expect("Invalid Branch Selection!", String.Join("|", Dialogs(Sub() frm.cmdShowReport.PerformClick())), "message")
        Expect(0, frm.DataGridView1.RowCount, "ledger rows")
        ' Item A050 has stock only in branch 2, so branch 1 alone starts from A100.
        frm.BranchList.SetItemChecked(0, True)
        ShowItem(frm, "")
        Expect("A100 Apple 3", frm.itemcdfm.Text & " " & frm.itemcdfm_desc.Text & " " & frm.DataGridView1.RowCount, "lowest item")
    End Sub

    Public Sub NavigationMovesThroughItemsWithStock()
        Reset()
        Dim frm As ICValuManual = ShowItem(OpenForm(), "A100")
        Dim seen As New List(Of String)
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
        Expect("0 25 500 OLD", String.Join(" ", Rows("select isnull(calccost,0),costrate,costamnt from ictran where vochno='P002'").Rows(0).ItemArray.Select(Function(x) CDec(x).ToString("0.##"))) & " " &
               Rows("select dracctcode from gltranlink where vochno='P002'").Rows(0)(0), "after No")
        Expect("Are You Sure, Save above changes ?", String.Join("|", Dialogs(Sub() frm.cmdSav.PerformClick())), "question")
        ' The opening row (P001, before the period) is not written; amounts are saved in whole units.
        Expect("1 12.5 563|1 30 600|0 10 1000", String.Join("|", Rows("select isnull(calccost,0),costrate,costamnt from ictran where vochno in ('P001','P002','S001') order by vochno desc").Rows.Cast(Of DataRow).Select(
            Function(r) String.Join(" ", r.ItemArray.Select(Function(x) CDec(x).ToString("0.##"))))), "ictran")
        Expect("1 PURC01 VEND01 500|101 CART01 VEND01 4", String.Join("|", Rows("select tranno,dracctcode,cracctcode,dramount from gltranlink where vochno='P002' order by tranno").Rows.Cast(Of DataRow).Select(
            Function(r) String.Join(" ", r(0), r(1), r(2), CDec(r(3)).ToString("0.##")))), "links")
        Expect("600 1600", Num(frm.DataGridView1, 1, "dramnt") & " " & Num(frm.DataGridView1, 1, "balamnt"), "ledger reloaded")
    End Sub
End Module
