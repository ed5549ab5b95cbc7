''' <summary>
''' Regenerates the general-ledger link rows for one voucher, which is keyed by branch, voucher type
''' and number, by copying amounts from the operational tables into the year-suffixed gltranlink
''' table. GenrGLLink first flags the voucher's existing gltran and gltranlink rows as cancelled. It
''' then runs a set of INSERT ... SELECT statements chosen by voucher type, and finally deletes the
''' flagged rows. RemoveGLLink does only the flagging. Both subs share the module-level query text,
''' error message and running transaction number, so each call overwrites what the previous one left
''' there. The first non-blank message returned by exec_sql is shown together with the query that
''' produced it, and the sub ends at that point.
''' </summary>
Module ADGLLink
    ''' <summary>
    ''' Module-level working state shared by both subs. mQuery holds the SQL being built and
    ''' mErrMessage holds the text returned by the last exec_sql call. A non-blank value of
    ''' mErrMessage is the only failure signal that either sub checks.
    ''' </summary>
    Dim mQuery, mErrMessage As String
    ''' <summary>
    ''' Running tranno for header-level link rows that have no ictran line number of their own. Each
    ''' GenrGLLink branch sets it to 0 or 100 before use, so a value left over from an earlier call
    ''' is never read.
    ''' </summary>
    Dim mtranno As Integer = 0
    ''' <summary>
    ''' Flags the voucher's gltran and gltranlink rows as cancelled (iscancel=1) but deletes
    ''' nothing. The flagged rows are removed only when GenrGLLink later runs for the same branch,
    ''' type and number. The voucher type is used exactly as passed, with no INT_ADD/INT_LESS-to-INT
    ''' mapping, so the caller must pass INT to reach the rows written for inter-branch vouchers.
    ''' </summary>
    Public Sub RemoveGLLink(ByVal m_brancode, ByVal m_vochtype, ByVal m_vochno)
        ' The year tag is appended to the table name, so only the current year's table is touched.
        ' The three values passed after the query fill the three ? markers in order: branch, type,
        ' number.
        mQuery = "update gltran" & sYearTag & " set iscancel=1 "
        mQuery = mQuery & "Where brancode=? and vochtype=? and vochno=? "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
        ' Len(Trim()) treats a message made only of spaces as success. On failure, the gltranlink
        ' update below is skipped, which leaves gltran flagged and gltranlink untouched.
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If
        ' Same flagging applied to the link table, keyed identically, so both tables agree on
        ' which rows are cancelled.
        mQuery = "update gltranlink" & sYearTag & " set iscancel=1 "
        mQuery = mQuery & "Where brancode=? and vochtype=? and vochno=? "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the link rows for one voucher in three stages: flag old rows, insert fresh rows
    ''' (iscancel 0) for the matching voucher type, then delete every row still flagged. The order
    ''' is what keeps this working, because new rows are written with iscancel 0 and so survive the
    ''' delete. If an insert fails, the sub exits with the old rows flagged but not deleted, and any
    ''' rows inserted before the failure stay in place. A voucher type that matches no branch ends
    ''' with its old rows deleted and nothing new written.
    ''' </summary>
    Public Sub GenrGLLink(ByVal m_brancode, ByVal m_vochtype, ByVal m_vochno)
        mErrMessage = ""
        ' INT_ADD and INT_LESS write and delete their links under INT, so INT is the type cancelled.
        Dim mcanceltype As String = IIf(m_vochtype = "INT_ADD" Or m_vochtype = "INT_LESS", "INT", m_vochtype)
        ' Flagging happens before any insert so the final delete, which matches only iscancel=1,
        ' removes the old rows and not the new ones. For example, an INT_ADD call flags rows of
        ' type INT here and later deletes them under INT, because that branch rewrites m_vochtype
        ' to INT.
        mQuery = "update gltran" & sYearTag & " set iscancel=1 "
        mQuery = mQuery & "Where brancode=? and vochtype=? and vochno=? "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, mcanceltype, m_vochno)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If
        ' Link rows are flagged under the same mapped type as gltran, so both tables end up
        ' cleared for the same voucher key.
        mQuery = "update gltranlink" & sYearTag & " set iscancel=1 "
        mQuery = mQuery & "Where brancode=? and vochtype=? and vochno=? "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, mcanceltype, m_vochno)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If
        ' Cash receipt: up to four balanced rows, one each for cash, cheque, card and online
        ' collection. Every row debits the method's own account code and credits the party account
        ' corrcode. Each one comes from the single oemast document matching the voucher key.
        If m_vochtype = "CRV" Then
            ' Numbering restarts per call, so the four collection rows get tranno 1 to 4 in the
            ' order cash, cheque, card, online.
            mtranno = 0
            ' Every error path above exits the sub, so mErrMessage is blank whenever execution
            ' reaches this guard. The same holds for every later guard of this form.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                ' Column list shared by the collection inserts. The SELECT that follows must
                ' supply values in exactly this order, 23 in all, ending with iscancel.
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                ' The counter is concatenated into the SQL text as a literal, not passed as a
                ' parameter. It is incremented before the insert, so the number is used up even
                ' when the SELECT finds no row.
                mQuery = mQuery & "select a.brancode,a.doctype,a.docno,a.docdate," & mtranno & ","
                ' Debit and credit both carry the same amount, so each link row is self-balancing:
                ' cash account debited and party account credited for collcash.
                mQuery = mQuery & "a.cashcode,a.corrcode,isnull(a.collcash,0),isnull(a.collcash,0),"
                ' The same remark goes into all four remark columns. With no matching glaccts row,
                ' acctdesc is null and the text ends with an empty name after "Customer: ".
                mQuery = mQuery & "'To Record Cash Collection '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cash Collection '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cash Collection '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cash Collection '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "a.refdocno,0,'','',0,0,'','CRV_CASH',0 "
                ' Left join, so a document whose corrcode has no account record is still posted.
                ' Only the remark text loses the name.
                mQuery = mQuery & "From (oemast" & sYearTag & " a left join glaccts b on b.brancode=a.brancode and b.acctcode=a.corrcode) "
                ' Cancelled documents and zero or null cash amounts produce no row. In that case
                ' the counter has still moved to 1, so cheque gets 2 whatever happens here.
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcash,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.doctype=? and a.docno=? "
                ' The voucher key maps to oemast's doctype and docno, so the voucher type passed
                ' in must equal the document type stored there.
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Cheque collection: debits cheqcode and credits corrcode for collcheq, numbered 2.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.doctype,a.docno,a.docdate," & mtranno & ","
                mQuery = mQuery & "a.cheqcode,a.corrcode,a.collcheq,a.collcheq,"
                mQuery = mQuery & "'To Record Cheque Collection '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cheque Collection '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cheque Collection '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cheque Collection '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "a.refdocno,0,'','',0,0,'','CRV_CHEQ',0 "
                mQuery = mQuery & "From (oemast" & sYearTag & " a left join glaccts b on b.brancode=a.brancode and b.acctcode=a.corrcode) "
                ' collcheq is compared without isnull, but a null value makes the comparison
                ' unknown and the row is excluded, which gives the same result as the other
                ' filters.
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.collcheq<>0 "
                mQuery = mQuery & "and a.brancode=? and a.doctype=? and a.docno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Card collection: debits cardcd and credits corrcode for collcard, numbered 3.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.doctype,a.docno,a.docdate," & mtranno & ","
                mQuery = mQuery & "a.cardcd,a.corrcode,isnull(a.collcard,0),isnull(a.collcard,0),"
                mQuery = mQuery & "'To Record Collection via Debit/Credit Card '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Collection via Debit/Credit Card '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Collection via Debit/Credit Card '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Collection via Debit/Credit Card '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "a.refdocno,0,'','',0,0,'','CRV_CARD',0 "
                mQuery = mQuery & "From (oemast" & sYearTag & " a left join glaccts b on b.brancode=a.brancode and b.acctcode=a.corrcode) "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcard,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.doctype=? and a.docno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Online collection: debits onlinecode and credits corrcode for collonline, numbered
            ' 4, tagged CRV_ONLINE.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.doctype,a.docno,a.docdate," & mtranno & ","
                mQuery = mQuery & "a.onlinecode,a.corrcode,isnull(a.collonline,0),isnull(a.collonline,0),"
                mQuery = mQuery & "'To Record Collection Online '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Collection Online '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Collection Online '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Collection Online '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "a.refdocno,0,'','',0,0,'','CRV_ONLINE',0 "
                mQuery = mQuery & "From (oemast" & sYearTag & " a left join glaccts b on b.brancode=a.brancode and b.acctcode=a.corrcode) "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collonline,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.doctype=? and a.docno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
        ElseIf m_vochtype = "CPV" Then
            ' Cash payment or refund: the same four collection amounts as CRV with the accounts
            ' swapped. The party account corrcode is debited and the payment-method account
            ' credited.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.doctype,a.docno,a.docdate," & mtranno & ","
                ' Reversed pair compared with CRV_CASH: dracctcode is corrcode and cracctcode is
                ' cashcode, for the same collcash amount.
                mQuery = mQuery & "a.corrcode,a.cashcode,isnull(a.collcash,0),isnull(a.collcash,0),"
                mQuery = mQuery & "'To Record Cash Refund '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cash Refund '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cash Refund '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cash Refund '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "a.refdocno,0,'','',0,0,'','CPV_CASH',0 "
                mQuery = mQuery & "From (oemast" & sYearTag & " a left join glaccts b on b.brancode=a.brancode and b.acctcode=a.corrcode) "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcash,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.doctype=? and a.docno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Cheque refund, tranno 2: debits corrcode and credits cheqcode for collcheq. Null or
            ' zero amounts insert nothing.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.doctype,a.docno,a.docdate," & mtranno & ","
                mQuery = mQuery & "a.corrcode,a.cheqcode,a.collcheq,a.collcheq,"
                mQuery = mQuery & "'To Record Cheque Refund '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cheque Refund '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cheque Refund '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Cheque Refund '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "a.refdocno,0,'','',0,0,'','CPV_CHEQ',0 "
                mQuery = mQuery & "From (oemast" & sYearTag & " a left join glaccts b on b.brancode=a.brancode and b.acctcode=a.corrcode) "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and a.collcheq<>0 "
                mQuery = mQuery & "and a.brancode=? and a.doctype=? and a.docno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Card refund, tranno 3: debits corrcode and credits cardcd for collcard.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.doctype,a.docno,a.docdate," & mtranno & ","
                mQuery = mQuery & "a.corrcode,a.cardcd,isnull(a.collcard,0),isnull(a.collcard,0),"
                mQuery = mQuery & "'To Record Refund via Debit/Credit Card '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Refund via Debit/Credit Card '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Refund via Debit/Credit Card '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Refund via Debit/Credit Card '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "a.refdocno,0,'','',0,0,'','CPV_CARD',0 "
                mQuery = mQuery & "From (oemast" & sYearTag & " a left join glaccts b on b.brancode=a.brancode and b.acctcode=a.corrcode) "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collcard,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.doctype=? and a.docno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Online refund, tranno 4: debits corrcode and credits onlinecode for collonline.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.doctype,a.docno,a.docdate," & mtranno & ","
                mQuery = mQuery & "a.corrcode,a.onlinecode,isnull(a.collonline,0),isnull(a.collonline,0),"
                mQuery = mQuery & "'To Record Refund Online '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Refund Online '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Refund Online '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "'To Record Refund Online '+' Customer: '+ltrim(rtrim(isnull(b.acctdesc,''))),"
                mQuery = mQuery & "a.refdocno,0,'','',0,0,'','CPV_ONLINE',0 "
                mQuery = mQuery & "From (oemast" & sYearTag & " a left join glaccts b on b.brancode=a.brancode and b.acctcode=a.corrcode) "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.collonline,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.doctype=? and a.docno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
        ElseIf m_vochtype = "CSL" Or m_vochtype = "SLS" Then
            Dim maccode, mreccode As String
            maccode = getitem(dsnCompType, dsnCompStr, "select commcode from adsetup where brancode=" & m_brancode)
            mreccode = ""
            Dim mdt As DataTable
            mQuery = "select a.* "
            mQuery = mQuery & "from glmast a "
            mQuery = mQuery & "where a.brancode=? "
            mQuery = mQuery & "and a.vochtype=? and a.vochno=? "
            mQuery = mQuery & "order by a.brancode,a.vochtype,a.vochno "
            mdt = getdata(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
            If mdt.Rows.Count >= 1 Then
                mreccode = IIf(IsDBNull(mdt.Rows(0)("prtyname")), "", mdt.Rows(0)("prtyname"))
            End If
            ' Sales voucher, receivable side: one row summing amtbcomm2 over the voucher's live
            ' ictran lines. It debits the customer account corrcode and leaves the credit account
            ' blank with a zero credit amount.
            If Len(Trim(mErrMessage)) <= 0 Then
                ' tranno is not in this column list, so the row takes the table's default for that
                ' column rather than a counter value.
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,"
                ' Example: two live lines with amtbcomm2 of 300 and 200 give one row debiting
                ' corrcode for 500. Null amounts count as 0.
                mQuery = mQuery & "a.corrcode,'',sum(isnull(b.amtbcomm2,0)),0,"
                mQuery = mQuery & "'To Record Receivable Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'',"
                mQuery = mQuery & "'To Record Receivable Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'',"
                mQuery = mQuery & "a.refno,'CSL_CUST',0 "
                mQuery = mQuery & "From ictran" & sYearTag & " b "
                mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) "
                mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                ' Grouping on the header's columns collapses all lines of the voucher into one
                ' row, as long as they share a header and a vochdate.
                mQuery = mQuery & "group by b.brancode,b.vochtype,b.vochno,b.vochdate,a.corrcode,a.prtyname,a.refno "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            ' Sales credits: one row per live ictran line, carrying the line's own tranno. The
            ' credit goes to the sales account taken from the item's control record (icitems then
            ' icitemctrl).
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                ' If an item has no control record, d.salecode is null and the row is written with
                ' a null credit account.
                mQuery = mQuery & "'',d.salecode,0,isnull(b.netamnt,0),"
                mQuery = mQuery & "'',"
                mQuery = mQuery & "'Sold Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'',"
                mQuery = mQuery & "'Sold Items Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                ' Item details (line number, code, description, quantity, cost centre) are copied
                ' so each link row can be traced back to its ictran line.
                mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,'CSL_ITEMS',0 "
                mQuery = mQuery & "From ictran" & sYearTag & " b "
                mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) "
                mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Header-level sales rows are numbered from 101 upward. Taken in order: COMM2 101,
            ' CART 102, PLUMB 103, CARD 104, positive ADJ 105, negative ADJ 106. A number is
            ' consumed even when its row is filtered out.
            mtranno = 100
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Commission-payable row: credits commcode2 with commamnt2 and leaves the debit
                ' side blank, tagged CSL_COMM2.
                mQuery = mQuery & "'',a.commcode2,0,isnull(a.commamnt2,0),"
                mQuery = mQuery & "'',"
                mQuery = mQuery & "'To Record Commission Payable '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'',"
                mQuery = mQuery & "'To Record Commission Payable '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','CSL_COMM2',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.commamnt2,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

            ' Per-line commission: uses b.tranno from ictran and does not advance mtranno, so it
            ' leaves the 101+ sequence alone.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                ' Debits the item control's commission account and credits the voucher's spercode
                ' account for the line's commamnt. Lines with zero or null commission are skipped.
                mQuery = mQuery & "d.commcode,a.spercode,"
                mQuery = mQuery & "isnull(b.commamnt,0),isnull(b.commamnt,0),"
                mQuery = mQuery & "'To Record Commission Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Commission Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Commission Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Commission Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,'CSL_COMM',0 "
                mQuery = mQuery & "From ictran" & sYearTag & " b "
                mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) and isnull(b.commamnt,0)<>0 "
                mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Cartage, tranno 102: debits the customer account corrcode and credits cartcode for
            ' cartamnt.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Both sides use the same amount, so the charge moves from the cartage account
                ' onto the customer's balance.
                mQuery = mQuery & "a.corrcode,a.cartcode,isnull(a.cartamnt,0),isnull(a.cartamnt,0),"
                mQuery = mQuery & "'To Record Cartage Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Cartage Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Cartage Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Cartage Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','CSL_CART',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.cartamnt,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Plumbing charges, tranno 103: debits corrcode and credits plumbcode for plumbchgs.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                mQuery = mQuery & "a.corrcode,a.plumbcode,isnull(a.plumbchgs,0),isnull(a.plumbchgs,0),"
                mQuery = mQuery & "'To Record Plumbering Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Plumbering Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Plumbering Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Plumbering Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','CSL_PLUMB',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.plumbchgs,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Card charges, tranno 104: debits corrcode and credits cardcode for cardchgs.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                mQuery = mQuery & "a.corrcode,a.cardcode,isnull(a.cardchgs,0),isnull(a.cardchgs,0),"
                mQuery = mQuery & "'To Record Card Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Card Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Card Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Card Expenses '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','CSL_CARD',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.cardchgs,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Rounding adjustment when adjamnt is positive, tranno 105: debits corrcode and
            ' credits adjcode.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                mQuery = mQuery & "a.corrcode,a.adjcode,isnull(a.adjamnt,0),isnull(a.adjamnt,0),"
                mQuery = mQuery & "'To Record Rounding Adjustment '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','CSL_ADJ',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                ' This block and the next filter on adjamnt > 0 and < 0, so at most one of them
                ' inserts a row. A zero adjustment inserts none, yet both numbers 105 and 106 are
                ' still consumed.
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.adjamnt,0)>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Negative rounding adjustment, tranno 106: the accounts are swapped so the row can
            ' carry a positive amount.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Example: adjamnt -0.40 gives adjcode debited 0.40 and corrcode credited 0.40.
                mQuery = mQuery & "a.adjcode,a.corrcode,abs(isnull(a.adjamnt,0)),abs(isnull(a.adjamnt,0)),"
                mQuery = mQuery & "'To Record Rounding Adjustment '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment '+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','CSL_ADJ',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.adjamnt,0)<0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Cost of goods sold: one row per distinct pair of consumption and purchase accounts
            ' across the voucher's lines. It debits conscode and credits purccode, and the row has
            ' no tranno.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,"
                ' abs is applied per line before summing. Lines with costamnt -120 and -80 under
                ' the same control record give a single row of 200.
                mQuery = mQuery & "d.conscode,d.purccode,sum(abs(isnull(b.costamnt,0))),sum(abs(isnull(b.costamnt,0))),"
                mQuery = mQuery & "'To Record COGS Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record COGS Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record COGS Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record COGS Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,'CSL_COGS',0 "
                mQuery = mQuery & "From ictran" & sYearTag & " b "
                mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                ' abs of a null cost is null, so lines with no cost are excluded along with
                ' zero-cost lines.
                mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) and abs(b.costamnt)<>0 "
                mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                ' Grouping by the account pair means items from two control records with different
                ' accounts produce two COGS rows.
                mQuery = mQuery & "group by b.brancode,b.vochtype,b.vochno,b.vochdate,"
                mQuery = mQuery & "d.conscode,d.purccode,a.prtyname,a.refno "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
        ElseIf m_vochtype = "SRT" Or m_vochtype = "CSR" Then
            Dim mreccode As String
            ' Account code from the branch's adsetup row, embedded later as the credit account of
            ' the SRT_COMM2 row.
            mreccode = getitem(dsnCompType, dsnCompStr, "select commcode from adsetup where brancode=" & m_brancode)
            ' Sales return, payable side: one row summing amtbcomm2 over the live lines. It
            ' credits the customer account corrcode, the mirror image of CSL_CUST.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,"
                ' The debit account is blank with a zero debit, and the full sum is credited. With
                ' lines of 300 and 200, corrcode is credited 500.
                mQuery = mQuery & "'',a.corrcode,0,sum(isnull(b.amtbcomm2,0)),"
                mQuery = mQuery & "'','To Record Payable To Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'','To Record Payable To Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,'SRT_CUST',0 "
                mQuery = mQuery & "From ictran" & sYearTag & " b "
                mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) "
                mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                mQuery = mQuery & "group by b.brancode,b.vochtype,b.vochno,b.vochdate,a.corrcode,a.prtyname,a.refno "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Return debits: one row per live line, debiting the item control's sales account for
            ' netamnt with the credit side blank.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                mQuery = mQuery & "d.salecode,'',isnull(b.netamnt,0),0,"
                mQuery = mQuery & "'Sale Returns Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),'',"
                mQuery = mQuery & "'Sale Returns Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),'',"
                mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,'SRT_ITEMS',0 "
                mQuery = mQuery & "From ictran" & sYearTag & " b "
                mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) "
                mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Header-level return rows are numbered from 101 upward. Taken in order: CART 101,
            ' PLUMB 102, CARD 103, positive ADJ 104, negative ADJ 105, COMM2 106. The per-line
            ' commission block in between uses b.tranno and takes no number.
            mtranno = 100
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Cartage on a return is the reverse of the sale: cartcode is debited and corrcode
                ' credited for cartamnt.
                mQuery = mQuery & "a.cartcode,a.corrcode,isnull(a.cartamnt,0),isnull(a.cartamnt,0),"
                mQuery = mQuery & "'To Record Cartage Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Cartage Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Cartage Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Cartage Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','SRT_CART',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.cartamnt,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Plumbing on a return, tranno 102: debits plumbcode and credits corrcode.
                mQuery = mQuery & "a.plumbcode,a.corrcode,isnull(a.plumbchgs,0),isnull(a.plumbchgs,0),"
                mQuery = mQuery & "'To Record Plumbering Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Plumbering Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Plumbering Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Plumbering Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','SRT_PLUMB',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.plumbchgs,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Card charges on a return, tranno 103: debits cardcode and credits corrcode.
                mQuery = mQuery & "a.cardcode,a.corrcode,isnull(a.cardchgs,0),isnull(a.cardchgs,0),"
                mQuery = mQuery & "'To Record Card Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Card Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Card Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Card Expenses : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','SRT_CARD',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.cardchgs,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Positive adjustment on a return, tranno 104: debits adjcode and credits corrcode,
            ' the reverse of CSL's positive case. Example: 0.25 debits adjcode 0.25.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                mQuery = mQuery & "a.adjcode,a.corrcode,isnull(a.adjamnt,0),isnull(a.adjamnt,0),"
                mQuery = mQuery & "'To Record Rounding Adjustment : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','SRT_ADJ',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.adjamnt,0)>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' Negative adjustment on a return, tranno 105: corrcode debited and adjcode
                ' credited with the absolute value.
                mQuery = mQuery & "a.corrcode,a.adjcode,abs(isnull(a.adjamnt,0)),abs(isnull(a.adjamnt,0)),"
                mQuery = mQuery & "'To Record Rounding Adjustment : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Rounding Adjustment : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','SRT_ADJ',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.adjamnt,0)<0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Per-line commission reversal: debits spercode and credits the item control's
            ' commcode for commamnt, keeping each line's own tranno.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                mQuery = mQuery & "a.spercode,d.commcode,isnull(b.commamnt,0),isnull(b.commamnt,0),"
                mQuery = mQuery & "'To Record Commission Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Commission Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Commission Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Commission Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,'SRT_COMM',0 "
                mQuery = mQuery & "From ictran" & sYearTag & " b "
                mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) and isnull(b.commamnt,0)<>0 "
                mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Commission-payable reversal, tranno 106: debits commcode2 for commamnt2.
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                ' The adsetup account read at the start of this branch is spliced into the SQL as
                ' a quoted literal for the credit account.
                mQuery = mQuery & "a.commcode2,'" & mreccode & "',isnull(a.commamnt2,0),isnull(a.commamnt2,0),"
                mQuery = mQuery & "'To Record Commission Payable : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Commission Payable : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Commission Payable : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record Commission Payable : Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,0,'','',0,0,'','SRT_COMM2',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.commamnt2,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
            ' Return cost: one row per line, not grouped as in CSL. It debits purccode and credits
            ' conscode for the absolute line cost.
            If Len(Trim(mErrMessage)) <= 0 Then
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,trantype,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                ' costamnt has no isnull here, but the filter below already drops null and zero
                ' costs.
                mQuery = mQuery & "d.purccode,d.conscode,abs(b.costamnt),abs(b.costamnt),"
                mQuery = mQuery & "'To Record COGS Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record COGS Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record COGS Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "'To Record COGS Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,'SRT_COGS',0 "
                mQuery = mQuery & "From ictran" & sYearTag & " b "
                mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) and abs(b.costamnt)<>0 "
                mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If

        ElseIf m_vochtype = "INT_ADD" Then
            ' Rewriting the type to INT makes both this insert and the final deletes use INT. That
            ' matches the type flagged at the start of the sub.
            m_vochtype = "INT"
            mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
            mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
            mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
            mQuery = mQuery & "iscancel) "
            mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
            ' Per line: debits the item's purchase account and credits corrcode for netamnt. No
            ' trantype is written.
            mQuery = mQuery & "d.purccode,a.corrcode,isnull(b.netamnt,0),isnull(b.netamnt,0),"
            mQuery = mQuery & "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'Purchased Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'Purchased Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,0 "
            mQuery = mQuery & "From ictran" & sYearTag & " b "
            ' The header is matched on its tobrancode, so the branch passed in is the receiving
            ' branch whose ictran lines are posted.
            mQuery = mQuery & "left join glmast" & sYearTag & " a on a.tobrancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
            mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
            mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
            mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) "
            mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If
        ElseIf m_vochtype = "INT_LESS" Then
            ' Sending side of an inter-branch voucher, also stored and later deleted under type
            ' INT.
            m_vochtype = "INT"
            mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
            mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
            mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
            mQuery = mQuery & "iscancel) "
            mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
            ' Per line: debits corrcode and credits the item's sales account for netamnt.
            mQuery = mQuery & "a.corrcode,d.salecode,isnull(b.netamnt,0),isnull(b.netamnt,0),"
            mQuery = mQuery & "'Sold Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'Sold Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'Sold Items to Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'Sold Items to Customer: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,0 "
            mQuery = mQuery & "From ictran" & sYearTag & " b "
            ' The header is matched on fmbrancode, so here the branch passed in is the sending
            ' branch.
            mQuery = mQuery & "left join glmast" & sYearTag & " a on a.fmbrancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
            mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
            mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
            mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) "
            mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If
        ElseIf m_vochtype = "DSP" Or m_vochtype = "RET" Or m_vochtype = "STO" Or m_vochtype = "STI" Then
            ' Stock movements: one grouped cost row per account pair and cost centre. DSP and STO
            ' debit consumption and credit purchase; RET and STI are posted the other way round.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                If m_vochtype = "DSP" Or m_vochtype = "STO" Then
                    mtranno = mtranno + 1
                    mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                    mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                    mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
                    mQuery = mQuery & "iscancel) "
                    ' tranno is the literal 1 for every grouped row. A voucher whose lines span
                    ' two cost centres therefore gets two rows, both numbered 1.
                    mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                    ' The line costs are made positive and then summed. The outer abs cannot
                    ' change a sum of non-negative values.
                    mQuery = mQuery & "d.conscode,d.purccode,abs(sum(abs(b.costamnt))),abs(sum(abs(b.costamnt))),"
                    mQuery = mQuery & "'TO RECORD CONSUMPTION','TO RECORD CONSUMPTION','TO RECORD CONSUMPTION','TO RECORD CONSUMPTION',"
                    ' A group spans several lines, so the item columns hold the smallest line
                    ' number, item code and description in the group, with quantities summed.
                    mQuery = mQuery & "a.refno,min(b.tranno),min(b.itemcode),min(c.itemdesc),sum(b.qty),b.pctrcode,b.pctrdesc,0 "
                    mQuery = mQuery & "From ictran" & sYearTag & " b "
                    mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                    mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                    mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                    mQuery = mQuery & "where (b.iscancel Is null Or b.iscancel<=0) "
                    mQuery = mQuery & "And b.brancode=? and b.vochtype=? and b.vochno=? "
                    ' Grouping includes refno and the cost-centre columns, so each distinct cost
                    ' centre gets its own row.
                    mQuery = mQuery & "group by b.brancode,b.vochtype,b.vochno,b.vochdate,d.conscode,d.purccode,a.refno,b.pctrcode,b.pctrdesc "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                    If Len(Trim(mErrMessage)) <> 0 Then
                        MsgBox(mErrMessage & " - " & mQuery)
                        Exit Sub
                    End If
                Else
                    ' RET and STI: the same grouping with purccode debited and conscode credited.
                    mtranno = mtranno + 1
                    mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                    mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                    mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
                    mQuery = mQuery & "iscancel) "
                    mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                    mQuery = mQuery & "d.purccode,d.conscode,abs(sum(abs(b.costamnt))),abs(sum(abs(b.costamnt))),"
                    mQuery = mQuery & "'TO RECORD CONSUMPTION','TO RECORD CONSUMPTION','TO RECORD CONSUMPTION','TO RECORD CONSUMPTION',"
                    mQuery = mQuery & "a.refno,min(b.tranno),min(b.itemcode),min(c.itemdesc),sum(b.qty),b.pctrcode,b.pctrdesc,0 "
                    mQuery = mQuery & "From ictran" & sYearTag & " b "
                    mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                    mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                    mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                    mQuery = mQuery & "where (b.iscancel Is null Or b.iscancel<=0) "
                    mQuery = mQuery & "And b.brancode=? and b.vochtype=? and b.vochno=? "
                    mQuery = mQuery & "group by b.brancode,b.vochtype,b.vochno,b.vochdate,d.conscode,d.purccode,a.refno,b.pctrcode,b.pctrdesc "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                    If Len(Trim(mErrMessage)) <> 0 Then
                        MsgBox(mErrMessage & " - " & mQuery)
                        Exit Sub
                    End If
                End If
            End If
        ElseIf m_vochtype = "ADJ" Then
            ' Stock adjustment: one grouped row per account pair and cost centre, always debiting
            ' conscode and crediting purccode.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                ' The sign of the cost is discarded per line. Lines of +50 and -30 produce one row
                ' of 80 rather than 20.
                mQuery = mQuery & "d.conscode,d.purccode,sum(abs(b.costamnt)),sum(abs(b.costamnt)),"
                mQuery = mQuery & "'TO RECORD ADJUSTMENT','TO RECORD ADJUSTMENT','TO RECORD ADJUSTMENT','TO RECORD ADJUSTMENT',"
                mQuery = mQuery & "a.refno,min(b.tranno),min(b.itemcode),min(c.itemdesc),sum(b.qty),b.pctrcode,b.pctrdesc,0 "
                mQuery = mQuery & "From ictran" & sYearTag & " b "
                mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                mQuery = mQuery & "where (b.iscancel Is null Or b.iscancel<=0) "
                mQuery = mQuery & "And b.brancode=? and b.vochtype=? and b.vochno=? "
                mQuery = mQuery & "group by b.brancode,b.vochtype,b.vochno,b.vochdate,d.conscode,d.purccode,a.refno,b.pctrcode,b.pctrdesc "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
        ElseIf m_vochtype = "IMP" Then
            ' Import purchase, first of three inserts: one row per item line debiting the item's
            ' purchase account for netamnt, with the credit side blank.
            mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
            mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
            mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
            mQuery = mQuery & "iscancel) "
            mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
            mQuery = mQuery & "d.purccode,'',isnull(b.netamnt,0),0,"
            mQuery = mQuery & "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'',"
            mQuery = mQuery & "'Purchases from Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'',"
            mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,0 "
            mQuery = mQuery & "From ictran" & sYearTag & " b "
            mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
            mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
            mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
            ' Lines marked ACCOUNTS are left out here and in the next insert. They are posted
            ' separately from ictranaccts by the third insert.
            mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) and (b.trantype is null or b.trantype<>'ACCOUNTS') "
            mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If
            ' Second import insert: one credit per item line to the supplier account corrcode. The
            ' amount comes from b.amount, a different column from the netamnt debited above.
            mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
            mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
            mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
            mQuery = mQuery & "iscancel) "
            mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
            mQuery = mQuery & "'',a.corrcode,0,b.amount,"
            mQuery = mQuery & "'',"
            mQuery = mQuery & "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'',"
            mQuery = mQuery & "'Purchases from Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,0 "
            mQuery = mQuery & "From ictran" & sYearTag & " b "
            mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
            mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
            mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
            mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) and (b.trantype is null or b.trantype<>'ACCOUNTS') "
            mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If
            ' Third import insert: extra charge lines from ictranaccts, each credited to the
            ' account stored on the line itself for b.amount, with no debit side.
            mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
            mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
            mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
            mQuery = mQuery & "iscancel) "
            mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
            mQuery = mQuery & "'',b.acctcode,0,b.amount,"
            mQuery = mQuery & "'','Import Purchased Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            mQuery = mQuery & "'','Import Purchased Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
            ' These rows carry no item, so the item columns are blank or zero and the reference
            ' comes from the header.
            mQuery = mQuery & "a.refno,0,'','',0,0,'',0 "
            mQuery = mQuery & "From ictranaccts" & sYearTag & " b "
            mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
            mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) and b.trantype='ACCOUNTS' "
            mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
            mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
            If Len(Trim(mErrMessage)) <> 0 Then
                MsgBox(mErrMessage & " - " & mQuery)
                Exit Sub
            End If
        ElseIf m_vochtype = "PUR" Or m_vochtype = "PRT" Then
            ' Within this branch only PUR takes the first path; PRT takes the Else.
            If m_vochtype = "IMP" Or m_vochtype = "PUR" Then
                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                    mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                    mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
                    mQuery = mQuery & "iscancel) "
                    mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                    ' Purchase: per line, debits the item's purchase account and credits the
                    ' supplier account corrcode for netamnt.
                    mQuery = mQuery & "d.purccode,a.corrcode,isnull(b.netamnt,0),isnull(b.netamnt,0),"
                    mQuery = mQuery & "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery & "'Purchased Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery & "'Purchased Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery & "'Purchased Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,0 "
                    mQuery = mQuery & "From ictran" & sYearTag & " b "
                    mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                    mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                    mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                    mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) "
                    mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                    If Len(Trim(mErrMessage)) <> 0 Then
                        MsgBox(mErrMessage & " - " & mQuery)
                        Exit Sub
                    End If
                End If
            Else
                ' Purchase return: one row per line with the purchase accounts reversed.
                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                    mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                    mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
                    mQuery = mQuery & "iscancel) "
                    mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,b.tranno,"
                    ' The supplier account corrcode is debited and the item's purchase account
                    ' credited for netamnt.
                    mQuery = mQuery & "a.corrcode,d.purccode,isnull(b.netamnt,0),isnull(b.netamnt,0),"
                    mQuery = mQuery & "'Purchased Returned Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery & "'Purchased Returned Item: '+ltrim(rtrim(isnull(c.itemdesc,'')))+' Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery & "'Purchased Returned Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery & "'Purchased Returned Vendor: '+ltrim(rtrim(isnull(a.prtyname,''))),"
                    mQuery = mQuery & "a.refno,b.tranno,b.itemcode,c.itemdesc,b.qty,b.pctrcode,b.pctrdesc,0 "
                    mQuery = mQuery & "From ictran" & sYearTag & " b "
                    mQuery = mQuery & "left join glmast" & sYearTag & " a on a.brancode=b.brancode and a.vochtype=b.vochtype and a.vochno=b.vochno "
                    mQuery = mQuery & "left join icitems" & sYearTag & " c on c.itemcode=b.itemcode "
                    mQuery = mQuery & "left join icitemctrl" & sYearTag & " d on d.ctrlcode=c.ctrlcode "
                    mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) "
                    mQuery = mQuery & "and b.brancode=? and b.vochtype=? and b.vochno=? "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                    If Len(Trim(mErrMessage)) <> 0 Then
                        MsgBox(mErrMessage & " - " & mQuery)
                        Exit Sub
                    End If
                End If
            End If
            ' Cartage on a purchase or return, tranno 101: debits cartcode and credits corrcode
            ' for cartamnt. No row is written when the charge is zero or null.
            mtranno = 100
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select a.brancode,a.vochtype,a.vochno,a.vochdate," & mtranno & ","
                mQuery = mQuery & "a.cartcode,a.corrcode,isnull(a.cartamnt,0),isnull(a.cartamnt,0),"
                mQuery = mQuery & "'To Record Cartage Expenses',"
                mQuery = mQuery & "'To Record Cartage Expenses',"
                mQuery = mQuery & "'To Record Cartage Expenses',"
                mQuery = mQuery & "'To Record Cartage Expenses',"
                mQuery = mQuery & "a.refno,0,'','',0,0,'',0 "
                mQuery = mQuery & "From glmast" & sYearTag & " a "
                mQuery = mQuery & "where (a.iscancel is null or a.iscancel<=0) and isnull(a.cartamnt,0)<>0 "
                mQuery = mQuery & "and a.brancode=? and a.vochtype=? and a.vochno=? "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
        ElseIf m_vochtype = "HRADV" Then
            ' Employee advance: one row per group of identical employee, counter account, remarks
            ' and cheque number. It debits empcode and credits corrcode for the summed advamnt,
            ' with tranno fixed at 1.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                ' The drremarks and both short remark columns take b.remarks, crremarks takes
                ' b.bremarks, and the cheque number is stored as the reference.
                mQuery = mQuery & "b.empcode,b.corrcode,sum(isnull(b.advamnt,0)),sum(isnull(b.advamnt,0)),b.remarks,b.bremarks,b.remarks,b.remarks,"
                mQuery = mQuery & "b.cheqno,0,'','',0,0,'',0 "
                ' HRTran has no year tag, unlike the other source tables, while the target link
                ' table still does.
                mQuery = mQuery & "From HRTran b "
                mQuery = mQuery & "where (b.iscancel Is null Or b.iscancel<=0) "
                mQuery = mQuery & "And b.brancode=? and b.vochtype=? and b.vochno=? "
                mQuery = mQuery & "group by b.brancode,b.vochtype,b.vochno,b.vochdate,b.empcode,b.corrcode,b.remarks,b.bremarks,b.cheqno "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
        ElseIf m_vochtype = "HRLOAN" Then
            ' Employee loan: the same shape as HRADV, summing loanamnt for each group of employee,
            ' account, remarks and cheque number.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                mQuery = mQuery & "b.empcode,b.corrcode,sum(isnull(b.loanamnt,0)),sum(isnull(b.loanamnt,0)),b.remarks,b.bremarks,b.remarks,b.remarks,"
                mQuery = mQuery & "b.cheqno,0,'','',0,0,'',0 "
                mQuery = mQuery & "From HRTran b "
                mQuery = mQuery & "where (b.iscancel Is null Or b.iscancel<=0) "
                mQuery = mQuery & "And b.brancode=? and b.vochtype=? and b.vochno=? "
                mQuery = mQuery & "group by b.brancode,b.vochtype,b.vochno,b.vochdate,b.empcode,b.corrcode,b.remarks,b.bremarks,b.cheqno "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
        ElseIf m_vochtype = "HRPRL" Then
            ' Payroll: one row per employee for the voucher, tranno 1.
            mtranno = 0
            If Len(Trim(mErrMessage)) <= 0 Then
                mtranno = mtranno + 1
                mQuery = "Insert Into gltranlink" & sYearTag & "(brancode,vochtype,vochno,vochdate,tranno,"
                mQuery = mQuery & "dracctcode,cracctcode,dramount,cramount,drremarks,crremarks,drremarksm,crremarksm,refno,"
                mQuery = mQuery & "ictranno,itemcode,itemdesc,qty,pctrcode,pctrdesc,"
                mQuery = mQuery & "iscancel) "
                mQuery = mQuery & "select b.brancode,b.vochtype,b.vochno,b.vochdate,1,"
                ' The debit account is a fixed literal code, and the employee account empcode is
                ' credited with the summed netpay.
                mQuery = mQuery & "'410024',b.empcode,sum(isnull(b.netpay,0)),sum(isnull(b.netpay,0)),"
                mQuery = mQuery & "'TO RECORD EMPLOYEE PAYABLE','TO RECORD EMPLOYEE PAYABLE',"
                mQuery = mQuery & "'TO RECORD EMPLOYEE PAYABLE','TO RECORD EMPLOYEE PAYABLE',"
                mQuery = mQuery & "'',0,'','',0,0,'',0 "
                mQuery = mQuery & "From HRTran b "
                ' Employees whose net pay is zero or null are left out of the posting.
                mQuery = mQuery & "where (b.iscancel Is null Or b.iscancel<=0) and isnull(b.netpay,0)<>0 "
                mQuery = mQuery & "And b.brancode=? and b.vochtype=? and b.vochno=? "
                mQuery = mQuery & "group by b.brancode,b.vochtype,b.vochno,b.vochdate,b.empcode "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
                If Len(Trim(mErrMessage)) <> 0 Then
                    MsgBox(mErrMessage & " - " & mQuery)
                    Exit Sub
                End If
            End If
        End If

        ' Removes the voucher's gltran rows flagged at the start. No branch inserts into gltran,
        ' so after a successful run the voucher has no gltran rows left.
        mQuery = "delete from gltran" & sYearTag & " where iscancel=1 and brancode=? and vochtype=? and vochno=? "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If
        ' Removes only the link rows flagged earlier. Rows inserted above carry iscancel 0 and
        ' stay. For INT_ADD and INT_LESS this runs under INT because m_vochtype was rewritten.
        mQuery = "delete from gltranlink" & sYearTag & " where iscancel=1 and brancode=? and vochtype=? and vochno=? "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, m_brancode, m_vochtype, m_vochno)
        If Len(Trim(mErrMessage)) <> 0 Then
            MsgBox(mErrMessage & " - " & mQuery)
            Exit Sub
        End If
    End Sub
End Module
