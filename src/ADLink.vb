''' <summary>
''' Opens an application form for a menu entry, found either by its description (ShowSource) or by
''' the voucher type of a linked document (ShowSourceDoc). Each method picks one menu row, copies
''' its values into shared variables and encodes its permission flags as the five-character sAccess
''' string. The form class is then found by name through reflection, created, shown modally and
''' disposed. The shared values stay set afterwards, so a form opened this way can read the menu
''' context and sLinkDoc while it runs.
''' </summary>
Module ADLink
    Dim mstrPass As String
    Dim mQuery As String
    Dim FrmExist As Boolean = False
    Dim DLLExist As Boolean = False
    ''' <summary>
    ''' Menu rows searched by ShowSource, which needs this table filled before it is called;
    ''' ShowSourceDoc does not read it.
    ''' </summary>
    Public dtMenu As DataTable
    Public Sub ShowSource(ByVal mMenuName As String, ByVal mlinkdoc As String)
        ' These are the defaults when no row matches: the description stays as passed in, access
        ' is full ("11111") and the other values are empty, so FrmExist stays False and no form is
        ' shown.
        FrmExist = False
        DLLExist = False
        sMenuid = ""
        sMenudesc = mMenuName
        sFormname = ""
        sFormpara = ""
        sModuleId = ""
        sDLLName = ""
        sAccess = "11111"
        For I As Integer = 0 To dtMenu.Rows.Count - 1
            ' Case-insensitive match on menudesc, with a null description treated as empty; Exit
            ' For below makes the first matching row win.
            If mMenuName.ToUpper = UCase(IIf(IsDBNull(dtMenu.Rows(I).Item("menudesc")) = True, "", dtMenu.Rows(I).Item("menudesc"))) Then
                FrmExist = True
                sAccess = ""
                sMenuid = IIf(IsDBNull(dtMenu.Rows(I).Item("menuid")) = True, "", dtMenu.Rows(I).Item("menuid"))
                sMenudesc = IIf(IsDBNull(dtMenu.Rows(I).Item("menudesc")) = True, "", dtMenu.Rows(I).Item("menudesc"))
                sFormname = IIf(IsDBNull(dtMenu.Rows(I).Item("formname")) = True, "", dtMenu.Rows(I).Item("formname"))
                sFormpara = IIf(IsDBNull(dtMenu.Rows(I).Item("formpara")) = True, "", dtMenu.Rows(I).Item("formpara"))
                sModuleId = IIf(IsDBNull(dtMenu.Rows(I).Item("moduleid")) = True, "", dtMenu.Rows(I).Item("moduleid"))
                sDLLName = ""
                ' Flags are appended in the order Add, Edit, Delete, Print, View, and Val gives 0
                ' for a non-numeric value. For example, AlowAdd 1, AlowEdt 0, AlowDel 0, AlowPrnt
                ' 2 and AlowView 1 give "10011".
                sAccess = sAccess & IIf(Val(dtMenu.Rows(I).Item("AlowAdd").ToString) >= 1, "1", "0")
                sAccess = sAccess & IIf(Val(dtMenu.Rows(I).Item("AlowEdt").ToString) >= 1, "1", "0")
                sAccess = sAccess & IIf(Val(dtMenu.Rows(I).Item("AlowDel").ToString) >= 1, "1", "0")
                sAccess = sAccess & IIf(Val(dtMenu.Rows(I).Item("AlowPrnt").ToString) >= 1, "1", "0")
                sAccess = sAccess & IIf(Val(dtMenu.Rows(I).Item("AlowView").ToString) >= 1, "1", "0")
                Exit For
            End If
        Next
        sLinkDoc = mlinkdoc

        Dim mobjclass As New Object
        Dim motype As Type
        Dim objImp As System.Reflection.Assembly

        mstrPass = ""
        ' Packs the connection and session values into one string of <TAG>value</TAG> pairs,
        ' inserting each value as it is.
        mstrPass &= "<CTYPE>" & dsnCompType & "</CTYPE>"
        mstrPass &= "<CSTR>" & dsnCompStr & "</CSTR>"
        mstrPass &= "<CID>" & sCompCode & "</CID>"
        mstrPass &= "<BID>" & sBranCode & "</BID>"
        mstrPass &= "<UID>" & sUserId & "</UID>"
        mstrPass &= "<MDES>" & sMenudesc & "</MDES>"
        mstrPass &= "<FPAR>" & sFormpara & "</FPAR>"
        mstrPass &= "<YID>" & sYearId & "</YID>"
        mstrPass &= "<ACCESS>" & sAccess & "</ACCESS>"
        mstrPass &= "<LINKDOC>" & sLinkDoc & "</LINKDOC>"
        If sDLLName.Trim.Length > 0 Then
            If System.IO.File.Exists(sStartupPath & "\components\" & sDLLName & ".dll") = False Then
                DLLExist = False
            Else
                DLLExist = True
            End If
        End If
        DLLExist = False
        If DLLExist = True Then
            objImp = System.Reflection.Assembly.LoadFrom(sStartupPath & "\components\" & sDLLName & ".dll")
            motype = objImp.GetType(UCase(sDLLName & ".MainClass"))
            mobjclass = Activator.CreateInstance(motype)
            mobjclass.callform(mstrPass).Showdialog()
        Else
            If FrmExist = True Then
                Dim frmD As Form
                Dim FrmType As Type, FrmPath As String, FrmName As String
                FrmName = sFormname
                ' The form class must sit in the namespace named by Application.ProductName; for a
                ' product "Acct" and formname "frmVoucher" the path is "Acct.frmVoucher".
                FrmPath = Application.ProductName & "." & FrmName

                ' The lookup ignores case and throws when the type is not found, so a bad formname
                ' in the menu table raises an exception here rather than giving Nothing.
                FrmType = Type.GetType(FrmPath, True, True)
                frmD = Activator.CreateInstance(FrmType)

                ' ShowDialog blocks until the form closes; the closed form is then disposed.
                frmD.Showdialog()
                frmD.Dispose()
                On Error GoTo 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' m_vochno becomes sLinkDoc before the query, so it is set even when no menu is found;
    ''' m_vochtype picks the menu through its form parameter.
    ''' </summary>
    Public Sub ShowSourceDoc(ByVal m_brancode, ByVal m_vochtype, ByVal m_vochno)
        sLinkDoc = m_vochno

        ' Users of type "A" or "S" get every permission as the constant 1. Any other user needs an
        ' aduserauth row with view permission for that menu.
        If sUserType = "A" Or sUserType = "S" Then
            mQuery = "select a.moduleid,a.menuid,a.menulevel,a.menudesc,a.iconno,a.submenu,a.notshow,a.dllname,"
            mQuery = mQuery & "a.formtype, a.formname, a.formpara, a.iscancel,"
            mQuery = mQuery & "1 as alowview,1 as alowadd,1 as alowedt,1 as alowdel,1 as alowprnt,1 as alowchck "
            mQuery = mQuery & "from ADMenu a "
            mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) "
            mQuery = mQuery & "and (a.notshow is null or a.notshow<=0) and a.formtype='T' and a.submenu=0 and a.formpara='" & Replace(Convert.ToString(m_vochtype), "'", "''") & "' "
            mQuery = mQuery & "order by a.menuid "
        Else
            mQuery = "select a.moduleid,a.menuid,a.menulevel,a.menudesc,a.iconno,a.submenu,a.notshow,a.dllname,"
            mQuery = mQuery & "a.formtype, a.formname, a.formpara, a.iscancel,"
            mQuery = mQuery & "b.alowview,b.alowadd,b.alowedt,b.alowdel,b.alowprnt,b.alowchck "
            mQuery = mQuery & "from ADMenu a, aduserauth b "
            mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) "
            mQuery = mQuery & "and (a.notshow is null or a.notshow<=0) and (b.alowview is not null and b.alowview>=1) "
            mQuery = mQuery & "and a.menuid = b.menuid and b.userid='" & Replace(sUserId, "'", "''") & "' and a.formtype='T' and a.submenu=0 and a.formpara='" & Replace(Convert.ToString(m_vochtype), "'", "''") & "' "
            mQuery = mQuery & "order by a.menuid "
        End If
        ' This is a local table, so the module-level dtMenu used by ShowSource is left unchanged.
        Dim dtMenu As DataTable
        dtMenu = getdata(dsnCompType, dsnCompStr, mQuery)
        ' When no active, visible transaction menu matches, nothing opens and the other shared
        ' menu values keep their earlier contents.
        If dtMenu.Rows.Count < 1 Then
            Exit Sub
        End If
        sAccess = ""
        ' Only the first row in menuid order is used when several menus share the voucher type.
        sMenuid = IIf(IsDBNull(dtMenu.Rows(0).Item("menuid")) = True, "", dtMenu.Rows(0).Item("menuid"))
        sMenudesc = IIf(IsDBNull(dtMenu.Rows(0).Item("menudesc")) = True, "", dtMenu.Rows(0).Item("menudesc"))
        sFormname = IIf(IsDBNull(dtMenu.Rows(0).Item("formname")) = True, "", dtMenu.Rows(0).Item("formname"))
        sFormpara = IIf(IsDBNull(dtMenu.Rows(0).Item("formpara")) = True, "", dtMenu.Rows(0).Item("formpara"))
        sModuleId = IIf(IsDBNull(dtMenu.Rows(0).Item("moduleid")) = True, "", dtMenu.Rows(0).Item("moduleid"))
        sDLLName = ""
        sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowAdd").ToString) >= 1, "1", "0")
        sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowEdt").ToString) >= 1, "1", "0")
        sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowDel").ToString) >= 1, "1", "0")
        sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowPrnt").ToString) >= 1, "1", "0")
        sAccess = sAccess & IIf(Val(dtMenu.Rows(0).Item("AlowView").ToString) >= 1, "1", "0")
        Dim frmD As Form
        Dim FrmType As Type, FrmPath As String
        Dim FrmName As String = sFormname
        FrmPath = Application.ProductName & "." & FrmName

        FrmType = Type.GetType(FrmPath, True, True)
        frmD = Activator.CreateInstance(FrmType)

        frmD.Showdialog()
        frmD.Dispose()
        On Error GoTo 0
    End Sub

End Module
