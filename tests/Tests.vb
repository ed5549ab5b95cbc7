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
End Module
