' Cancels a voucher by setting iscancel on its matching rows in the ictran, gltran, gltranlink,
' glmast and dmmast tables, then recomputes the dispatched quantities on the source invoice that
' the voucher points at. The delete handler acts only outside add mode. It first refuses vouchers
' dated within the posted period read from adsetup, then asks for confirmation. Each SQL update
' runs only while the previous one returned no error text, and the first error stops the chain and
' is shown in the status label and a message box. Text fields pass through SqlText before going
' into the SQL, table names carry the sYearTag suffix, and on success the fields are cleared by
' InitReco for the next document.
Partial Public Class OEUpdtDC_IXVOTIA
    Inherits System.Windows.Forms.Form

    Dim CurRec As VariantType
    Dim AddMode As VariantType    ' to Add / Edit
    Dim misErrors As VariantType  ' to store number of errors

    Dim mQuery As String      'to store the sql cmd 
    Dim mErrMessage As String 'to store the resulting error msg

    Friend WithEvents txtMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents brancode As System.Windows.Forms.TextBox
    Friend WithEvents sinvtype As System.Windows.Forms.TextBox
    Friend WithEvents sinvno As System.Windows.Forms.TextBox
    Friend WithEvents vochdate As System.Windows.Forms.DateTimePicker
    Friend WithEvents vochtype As System.Windows.Forms.TextBox
    Friend WithEvents vochno As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a quoted SQL literal; for example
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

#Region "D E L E T E"
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        TabControl1.SelectedTab = TabPage1
        ' Resets the error counter; VariantType.Empty is zero, so the += 1 below counts up from
        ' zero.
        misErrors = VariantType.Empty

        ' Cancellation happens only when AddMode is Empty, meaning no new document is being added;
        ' otherwise the click does nothing.
        If AddMode = VariantType.Empty Then
            Dim lookdate As Date = vochdate.Value
            Dim mGetDate As String = ""
            ' Latest posting date in adsetup, returned as text; an empty result means no period
            ' has been posted, and the check is skipped.
            mGetDate = DBFunctions.getitem(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, "select max(postdate) as postdate from adsetup ")
            If IsDBNull(mGetDate) Then
            ElseIf Len(Trim(mGetDate)) <= 0 Then
            ElseIf Format(lookdate, sDtQuery) <= Trim(mGetDate) Then
                MsgBox("Cannot delete transactions in Posted Period", MsgBoxStyle.OkOnly, "WARNING")
                misErrors += 1
            End If
            If misErrors > 0 Then
                Exit Sub
            End If

            ' Answering No leaves every table untouched.
            If MsgBox("Are You Sure, Cancel this document ?", MsgBoxStyle.YesNo, "Question") = MsgBoxResult.Yes Then
                misErrors = VariantType.Empty
                mErrMessage = ""

                ' First of five flag updates keyed by voucher type, number and branch; Val turns a
                ' blank or non-numeric branch into 0, which then matches only branch 0 rows.
                mQuery = "Update ictran" & sYearTag & " set "
                mQuery += "iscancel=1 "
                mQuery += "Where vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
                ' exec_sql returns error text, empty on success; every later step is guarded by
                ' that text being blank, so the first failure skips the rest.
                mErrMessage = DBFunctions.exec_sql(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)

                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Update gltran" & sYearTag & " set "
                    mQuery += "iscancel=1 "
                    mQuery += "Where vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
                    mErrMessage = DBFunctions.exec_sql(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
                End If
                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Update gltranlink" & sYearTag & " set "
                    mQuery += "iscancel=1 "
                    mQuery += "Where vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
                    mErrMessage = DBFunctions.exec_sql(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
                End If
                If Len(Trim(mErrMessage)) <= 0 Then
                    ' The header tables also record who cancelled the voucher and when, to the
                    ' minute, using the current user and the clock.
                    mQuery = "Update glmast" & sYearTag & " set "
                    mQuery += "iscancel=1,"
                    mQuery += "cancuser='" & SqlText(sUserId) & "',"
                    mQuery += "cancdttm='" & Format(Now, "yyyy/MM/dd HH:mm") & "' "
                    mQuery += "Where vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
                    mErrMessage = DBFunctions.exec_sql(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
                End If

                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "Update dmmast" & sYearTag & " set "
                    mQuery += "iscancel=1,"
                    mQuery += "cancuser='" & SqlText(sUserId) & "',"
                    mQuery += "cancdttm='" & Format(Now, "yyyy/MM/dd HH:mm") & "' "
                    mQuery += "Where vochtype='" & SqlText(vochtype.Text) & "' and vochno='" & SqlText(vochno.Text) & "' and brancode=" & Val(brancode.Text) & " "
                    mErrMessage = DBFunctions.exec_sql(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
                End If

                ' Runs after this document's lines are marked cancelled, so they drop out of the
                ' sum. Each uncancelled line of the source invoice gets the total dispatched by
                ' uncancelled lines of this voucher type whose header points at that invoice and
                ' whose sinvtranno matches its tranno. For example, deliveries of 5 and 2 against
                ' tranno 3 leave 5 once the 2 is cancelled, and 0 once both are.
                If Len(Trim(mErrMessage)) <= 0 Then
                    mQuery = "update ictran" & sYearTag & " set qtydsp = coalesce(("
                    mQuery += "select sum(a.qtydsp) from ictran" & sYearTag & " a "
                    mQuery += "left join glmast" & sYearTag & " b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno "
                    mQuery += "where (a.iscancel is null or a.iscancel<=0) and a.vochtype='" & SqlText(vochtype.Text) & "' and a.brancode=ictran" & sYearTag & ".brancode "
                    mQuery += "and b.sinvtype=ictran" & sYearTag & ".vochtype and b.sinvno=ictran" & sYearTag & ".vochno "
                    mQuery += "and a.itemcode=ictran" & sYearTag & ".itemcode "
                    mQuery += "and a.sinvtranno=ictran" & sYearTag & ".tranno "
                    mQuery += "), 0) "
                    mQuery += "where (iscancel is null or iscancel<=0) "
                    mQuery += "and vochtype='" & SqlText(sinvtype.Text) & "' and vochno='" & SqlText(sinvno.Text) & "' and brancode=" & Val(brancode.Text) & " "
                    mErrMessage = DBFunctions.exec_sql(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, mQuery)
                End If

                ' Any error from the chain is shown in the status label and a message box, and the
                ' form keeps its fields so the user can try again.
                If Len(Trim(mErrMessage)) > 0 Then
                    misErrors += 1
                    txtMessage.Text = mErrMessage

                    MsgBox("Cancellation Failed ...... " & Trim(mErrMessage))
                    Exit Sub
                End If
                MsgBox("Document Cancelled Seccessfully!")
                ' Clearing the number and resetting the mode and current record return the form to
                ' an idle state before InitReco blanks the rest.
                vochno.Text = ""

                AddMode = VariantType.Empty
                CurRec = VariantType.Empty
                Call InitReco()
            End If
        End If
    End Sub
#End Region

    ''' <summary>Clears the document fields for the next document.</summary>
    Private Sub InitReco()
        ' Blanks the branch, voucher and source invoice fields and sets the date to today; AddMode
        ' and CurRec are left to the caller.
        For Each field As TextBox In {brancode, vochtype, vochno, sinvtype, sinvno}
            field.Text = ""
        Next
        vochdate.Value = Today
    End Sub

End Class
