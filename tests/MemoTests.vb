Namespace Tests

    ''' <summary>FrmMemoData.aspx and FrmMemoPicker.aspx, and a page opened from a menu.</summary>
    Public Class MemoTests

        Private ReadOnly objBrowser As New Browser

        Public Sub New()
            Db.Clear()
        End Sub

        ''' <summary>
        ''' Inserts memos numbered 1 to parCount in year 112, each with an alias equal to its number
        ''' and text 註記內容n. Both flags are '1', and the creator defaults to "other", which is not
        ''' the signed-in user tester.
        ''' </summary>
        Private Shared Sub AddMemos(ByVal parTable As String, ByVal parCount As Integer, Optional ByVal parUser As String = "other")
            For intNo As Integer = 1 To parCount
                ' @p0 is used twice, so memoNo and memoAliasNo always get the same value.
                Db.Exec("Insert Into " & parTable & " (memoYear, memoNo, memoAliasNo, memo, memoCreateUser, memoEditFlag, memoDelFlag) Values (112, @p0, @p0, @p1, @p2, '1', '1')", intNo, "註記內容" & intNo, parUser)
            Next
        End Sub

        ''' <summary>The memo texts the grid lists, in order.</summary>
        Private Function GridMemos() As String
            ' Skip(1) drops the first matched row, and the filter below keeps only rows of five
            ' cells. Rows with any other cell count, such as a pager row, are left out, and cell
            ' index 3 holds the memo text.
            Dim objRows = objBrowser.Node("DataGrid1").SelectNodes(".//tr[td]").Skip(1)
            Return String.Join(",", objRows.Select(Function(r) r.SelectNodes("td")).Where(Function(c) c.Count = 5).Select(Function(c) c(3).InnerText.Trim))
        End Function

        ''' <summary>The select link of the grid's row parIndex on this page.</summary>
        Private Function RowLink(ByVal parIndex As Integer) As HtmlAgilityPack.HtmlNode
            ' ElementAt counts only the links whose text is 選, from zero, and throws if there are
            ' fewer than parIndex + 1.
            Return objBrowser.Links("DataGrid1").Where(Function(a) a.InnerText.Trim = "選").ElementAt(parIndex)
        End Function

        <Test>
        Public Sub MemoData_SendsASignedOutUserToSignIn()
            ' Signed out, the page must redirect to sign-in; once signed in, the same URL must
            ' stay on the page.
            objBrowser.Open("FrmMemoData.aspx?rptflag=6")
            Check.Contains("SignIn.aspx", objBrowser.Url, "sent to sign-in")
            objBrowser.SignIn()
            objBrowser.Open("FrmMemoData.aspx?rptflag=6")
            Check.Contains("FrmMemoData.aspx", objBrowser.Url, "reaches the page")
        End Sub

        <Test>
        Public Sub MemoData_AddEditAndDelete()
            AddMemos("ficEntrustMemo", 1)
            ' mod=2 with one memo already stored, so Add must propose number 2.
            objBrowser.SignIn().Open("FrmMemoData.aspx?rptflag=6&mod=2").Click("BtnAdd")
            Check.Equal("2", objBrowser.Value("ctl_MemoNo"), "next number of the year")
            objBrowser.SetText("ctl_MemoAlisaNo", "2").SetText("ctl_Memo", "新的註記").Click("BtnSave")
            Check.Contains("更新成功!", objBrowser.Alerts())
            Check.Equal("新的註記|tester", Db.Scalar("Select memo + '|' + memoCreateUser From ficEntrustMemo Where memoNo=2"), "stored")
            ' Memo 2 must come before memo 1, and after the save the form shows that top row.
            Check.Equal("新的註記,註記內容1", GridMemos(), "listed, newest first")
            Check.Equal("新的註記", objBrowser.Value("ctl_Memo"), "first row shown")
            ' The first 選 link is expected to load memo 1 into the form.
            objBrowser.ClickLink(RowLink(0))
            Check.Equal("註記內容1", objBrowser.Value("ctl_Memo"), "selected row shown")
            objBrowser.Click("BtnEdit").SetText("ctl_Memo", "改過的註記").Click("BtnSave")
            Check.Equal("改過的註記", Db.Scalar("Select memo From ficEntrustMemo Where memoNo=1"), "updated")
            ' Only the first 10 characters of the stored time are compared with today's date in
            ' yyyy/MM/dd.
            Check.Equal(Format(Now, "yyyy/MM/dd"), Left(Db.Scalar("Select memoModifyDTime From ficEntrustMemo Where memoNo=1"), 10), "time of the change")
            objBrowser.Click("BtnDelete")
            Check.Contains("資料刪除成功。", objBrowser.Alerts())
            ' Deleting memo 1 must leave memo 2 as the only row.
            Check.Equal("2", Db.Scalar("Select memoNo From ficEntrustMemo"), "deleted")
        End Sub

        <Test>
        Public Sub MemoData_OnlyOwnMemosWithTheirFlagCanBeChanged_OrAnyWithMod2()
            AddMemos("ficEntrustMemo", 1)
            ' Memo 2 belongs to tester, with edit flag '1' and delete flag '0'. As the newest
            ' memo, it is the row the page opens on.
            Db.Exec("Insert Into ficEntrustMemo (memoYear, memoNo, memoAliasNo, memo, memoCreateUser, memoEditFlag, memoDelFlag) Values (112, 2, 2, '自己的', 'tester', '1', '0')")
            objBrowser.SignIn().Open("FrmMemoData.aspx?rptflag=6")
            Check.IsTrue(objBrowser.Enabled("BtnEdit") AndAlso Not objBrowser.Enabled("BtnDelete"), "own memo: edit flag set, delete flag not")
            ' Selecting memo 1, created by "other", must disable both buttons when mod is absent.
            objBrowser.ClickLink(RowLink(0))
            Check.IsTrue(Not objBrowser.Enabled("BtnEdit") AndAlso Not objBrowser.Enabled("BtnDelete"), "another's memo")
            ' With mod=2, both buttons are enabled even on another user's memo.
            objBrowser.Open("FrmMemoData.aspx?rptflag=6&mod=2").ClickLink(RowLink(0))
            Check.IsTrue(objBrowser.Enabled("BtnEdit") AndAlso objBrowser.Enabled("BtnDelete"), "mod=2")
        End Sub

        <Test>
        Public Sub MemoData_FindsPagesAndSorts()
            AddMemos("ficEntrustMemo", 12)
            objBrowser.SignIn().Open("FrmMemoData.aspx?rptflag=6")
            ' Twelve memos, but one page lists only ten.
            Check.Equal(10, GridMemos().Split(","c).Length, "one page")
            objBrowser.SetText("TBSearchSql", "註3").PostBack("TBSearchSql")
            Check.Equal("註記內容3", objBrowser.Value("ctl_Memo"), "moved to memo 3")
            Check.Contains("註記內容3", GridMemos(), "on its page")
            ' The grid's last link is expected to be the pager link to page two. Newest first,
            ' that page holds memos 2 and 1.
            objBrowser.Open("FrmMemoData.aspx?rptflag=6").ClickLink(objBrowser.Links("DataGrid1").Last)
            Check.Equal("註記內容2,註記內容1", GridMemos(), "second page")
            ' The first link holding 註記內容 is the column header. Sorting ascending as text gives 1,
            ' 10, 11, 12, 2, …, 7 on page one, so page two, still shown, holds 8 and 9.
            objBrowser.ClickLink(objBrowser.Links("DataGrid1").First(Function(a) a.InnerText.Contains("註記內容")))
            Check.Contains("註記內容▲", objBrowser.Node("DataGrid1").InnerText, "sorted up")
            Check.Equal("註記內容8,註記內容9", GridMemos(), "second page of the texts in order")
        End Sub

        <Test>
        Public Sub MemoData_SearchDialogNarrowsTheList()
            AddMemos("ficEntrustMemo", 3)
            ' Of the three memo texts, only 註記內容2 contains 容2.
            objBrowser.SignIn().Open("FrmMemoData.aspx?rptflag=6").SetText("TBFindSql", "容2").Click("BtnSearch")
            Check.Equal("註記內容2", GridMemos(), "found")
        End Sub

        <Test>
        Public Sub MemoData_Rptflag7KeepsSubsidyMemos_AndReturnGoesToThePicker()
            ' rptflag=7 must read ficSubsidyMemo, and ShowBtn=y adds the Return button that leads
            ' to the picker.
            AddMemos("ficSubsidyMemo", 1)
            objBrowser.SignIn().Open("FrmMemoData.aspx?rptflag=7&ShowBtn=y")
            Check.Equal("註記內容1", GridMemos(), "subsidy memos")
            objBrowser.Click("btnReturn")
            Check.Contains("FrmMemoPicker.aspx?rptflag=7", objBrowser.Url, "back to the picker")
            objBrowser.Open("FrmMemoData.aspx?rptflag=6")
            Check.IsTrue(objBrowser.Node("btnReturn") Is Nothing, "no Return without ShowBtn")
        End Sub

        <Test>
        Public Sub MenuMode_IsActedOn()
            AddMemos("ficSubsidyMemo", 1)
            ' Menu M1 is tied through group 1, with mode rptflag=7&mod=2, to user 1. The page
            ' opened by MenuID alone must behave as that mode: it lists subsidy memos and enables
            ' Delete on another user's memo.
            Db.Exec("Insert Into sysMenuBase (PK_MnuNo, mnuName) Values ('M1', '補助註記')")
            Db.Exec("Insert Into sysGroupData (PK_grpNo, PK_MnuNo, mnuMode) Values (1, 'M1', 'rptflag=7&mod=2')")
            Db.Exec("Insert Into sysUserPower (PK_usrNo, PK_grpNo) Values (1, 1)")
            objBrowser.SignIn().Open("FrmMemoData.aspx?MenuID=M1")
            Check.Equal("註記內容1", GridMemos(), "subsidy memos")
            Check.IsTrue(objBrowser.Enabled("BtnDelete"), "mod=2 rights on another's memo")
        End Sub

        <Test>
        Public Sub Picker_MovesMemosAndReturnsTheKeys()
            AddMemos("ficEntrustMemo", 3)
            ' memokeys=112:1 puts memo 1 in the chosen grid, GridView2, before any action.
            objBrowser.SignIn().Open("FrmMemoPicker.aspx?rptflag=6&memokeys=112:1")
            Check.Contains("註記內容1", objBrowser.Node("GridView2").InnerText, "preselected")
            ' All three texts contain 內容, but the chosen memo 1 is left out of GridView1, leaving
            ' two rows.
            objBrowser.SetText("TBAcmMemo", "內容").Click("BtnList")
            Check.Equal(2, objBrowser.Node("GridView1").SelectNodes(".//tr[td]").Count, "listed, less the chosen")
            objBrowser.Tick(objBrowser.Node("GridView1").SelectNodes(".//input[@type='checkbox']")(0).Id).Click("btnSelect")
            Check.Equal(2, objBrowser.Node("GridView2").SelectNodes(".//tr[td]").Count, "selected")
            objBrowser.Click("btnSelectAll")
            Check.Equal(3, objBrowser.Node("GridView2").SelectNodes(".//tr[td]").Count, "all selected")
            ' Unticking the third chosen row leaves memos 1 and 2, whose keys and 註-prefixed
            ' aliases btnOK hands to the opener as one string.
            objBrowser.Tick(objBrowser.Node("GridView2").SelectNodes(".//input[@type='checkbox']")(2).Id).Click("btnRemove")
            Check.Equal(2, objBrowser.Node("GridView2").SelectNodes(".//tr[td]").Count, "removed")
            objBrowser.Click("btnOK")
            Check.Contains("fnGetInfo('112:1,112:2│註1、註2');window.close();", objBrowser.Html, "keys and aliases to the opener")
            ' Remove All empties GridView2, so all three memos show again in GridView1.
            objBrowser.Click("btnRemoveAll")
            Check.Equal(3, objBrowser.Node("GridView1").SelectNodes(".//tr[td]").Count, "all removed")
            objBrowser.Click("BtnAdd")
            Check.Contains("FrmMemoData.aspx?ShowBtn=y&rptflag=6", objBrowser.Url, "Add")
        End Sub

    End Class

End Namespace
