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

End Module
