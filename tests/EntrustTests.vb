Namespace Tests

    ''' <summary>FrmEntrustData.aspx, driven over HTTP as a browser posts it.</summary>
    Public Class EntrustTests

        Friend Const strActKeys As String = "112:5:1:0:0:0:0:0:0:0:0:0:5"
        Private ReadOnly strUrl As String = "FrmEntrustData.aspx?acmYear=112&acmNo=5&acvNo=1&acmNoPrv=5&acmWordNum=A001&acmPayName=" & Uri.EscapeDataString("甲公司") & "&acmMemo=" & Uri.EscapeDataString("測試摘要")
        Private ReadOnly objBrowser As New Browser

        Public Sub New()
            Db.Clear()
            Db.AddVoucherLine(5, 1, "A001", "甲公司", "02510101")
            Db.Exec("Insert Into ficEntrustMemo (memoYear, memoNo, memoAliasNo, memo, memoShowFlag) Values (112, 1, 1, '常用註一', '1'), (112, 2, 2, '註二', '0')")
            objBrowser.SignIn()
        End Sub

        Private Function OpenAndAdd(Optional ByVal parUrlTail As String = "") As Browser
            Return objBrowser.Open(strUrl & parUrlTail).Click("BtnAdd")
        End Function

        ''' <summary>Every part filled as a user does, with ROC dates and two memos picked.</summary>
        Private Function FillAll() As Browser
            With objBrowser
                .SetText("TBV2Money", "500,000").SetText("TBContractDate", "112/01/05").SetText("TBContractBDate", "112/02/01").SetText("TBContractEDate", "112/03/01")
                .Tick("CBgov_y").Tick("CBauth_a").Tick("CBreport_y").Tick("CBjudge_y").Tick("CBproc_s").Tick("CBcheck_n")
                .SetText("TBmemo1", "備註").SetText("TBMemoKeys", "112:1,112:2")
            End With
            Return objBrowser
        End Function

        Private Sub SaveCase()
            OpenAndAdd()
            FillAll().Click("BtnSave")
            Check.Equal("", objBrowser.Alerts(), "save")
        End Sub

        <Test>
        Public Sub Open_ShowsAnEmptyFormWithThePayeeAndMemoOfTheUrl()
            objBrowser.Open(strUrl)
            Check.Equal("A001-0-0", objBrowser.Value("LBAcmWordNum"), "document")
            Check.Equal("甲公司", objBrowser.Value("TBPayName"), "payee")
            Check.Equal("測試摘要", objBrowser.Value("TBacmMemo"), "memo")
            Check.Contains("LightPink", objBrowser.Node("TBPayName").GetAttributeValue("style", ""), "pink")
            Check.Equal("", objBrowser.Value("TBPrjCaseNo"), "no case")
            Check.IsTrue(objBrowser.Enabled("BtnAdd") AndAlso Not objBrowser.Enabled("BtnSave"), "Add on, Save off")
            objBrowser.Open(strUrl.Replace("A001", Uri.EscapeDataString("A<B>")))
            Check.Equal("A<B>-0-0", objBrowser.Value("LBAcmWordNum"), "document number shown as text")
        End Sub

        <Test>
        Public Sub Save_WithNothingTicked_ListsEveryMissingPartAndWritesNothing()
            OpenAndAdd().Click("BtnSave")
            Dim strAlert As String = objBrowser.Alerts()
            For Each strPart As String In {"(1).請設定「合約金額」", "(2).請設定「訂約日期」", "(3).請設定「完成預定日期」", "(4).請設定「完成實際日期」", "(5).請設定「按政府採購法辦理」",
                                           "(6).請設定「委託辦理事項類別」", "(7).請設定「報告」", "(8).請設定「評審」", "(9).請設定「委託事項(報告)處理」", "(10).請設定「是否派員就地抽查」",
                                           "(11).因為沒有輸入「完成實際日期」"}
                Check.Contains(strPart, strAlert)
            Next
            Check.Equal("0|0", Db.Scalar("Select Count(*) From ficEntrustData") & "|" & Db.Scalar("Select Count(*) From RelActEntrustDtl"), "nothing written")
        End Sub

        <Test>
        Public Sub Save_WhenNoSideIsTaken_TheMemoIsRequired()
            OpenAndAdd()
            With objBrowser
                .Tick("CBNoV2MoneyFlag").SetText("TBContractDate", "112/07/15").SetText("TBContractBDate", "112/08/01").SetText("TBContractEDate", "112/09/01")
                .Tick("CBgov_n").Tick("CBauth_s").Tick("CBreport_n").Tick("CBjudge_n").Tick("CBproc_o").Tick("CBcheck_n").Click("BtnSave")
            End With
            Dim strAlert As String = objBrowser.Alerts()
            For Each strPart As String In {"(1).因為「訂約日期」大於7/1", "(2).因為「按政府採購法辦理」選「否」", "(3).因為「報告」選「無」", "(4).因為「評審」選「無」",
                                           "(5).因為「委託事項(報告)處理」選「其他委託事項」", "(6).因為「是否派員就地抽查」選「否」"}
                Check.Contains(strPart, strAlert)
            Next
            Check.NotContains("(7)", strAlert)
            objBrowser.SetText("TBContractDate", "112/06/30").SetText("TBmemo1", "說明").Click("BtnSave")
            Check.Equal("", objBrowser.Alerts(), "saved with a memo")
            Check.Equal("V|2023/06/30", Db.Scalar("Select NoV2MoneyFlag + '|' + ContractDate From ficEntrustData"), "flags and western date stored")
        End Sub

        <Test>
        Public Sub Save_WritesCaseLinkMemosAndReport_AndReopeningShowsThem()
            SaveCase()
            Check.Equal("1|500000|2023/01/05|V|", Db.Scalar("Select LTrim(prjCaseNo) + '|' + LTrim(V2Money) + '|' + ContractDate + '|' + gov_y + '|' + IsNull(gov_n,'') From ficEntrustData Where prjYear=112"), "case")
            Check.Equal("112:1", Db.Scalar("Select PrjCaseKeys From RelActEntrustDtl Where ActKeys=@p0", strActKeys), "link")
            Check.Equal("2", Db.Scalar("Select Count(*) From RelEntrustMemo Where ActKeys=@p0 And PrjCaseKeys='112:1'", strActKeys), "memos")
            Check.Equal("甲公司", Db.Scalar("Select PayName From ficReport6 Where ActKeys=@p0", strActKeys), "report row")
            objBrowser.Open(strUrl)
            Check.Equal("1", objBrowser.Value("TBPrjCaseNo"), "case number")
            Check.Equal("112/01/05", objBrowser.Value("TBContractDate"), "ROC date")
            Check.Equal("500,000", objBrowser.Value("TBV2Money"), "money")
            Check.Equal("True|False", objBrowser.Value("CBgov_y") & "|" & objBrowser.Value("CBgov_n"), "boxes")
            Check.Equal("112:1,112:2", objBrowser.Value("TBMemoKeys"), "memo keys")
        End Sub

        <Test>
        Public Sub Edit_ShowsTheQuickMemoList_AndCancelReloads()
            SaveCase()
            objBrowser.Open(strUrl).Click("BtnEdit")
            Check.IsTrue(objBrowser.Node("Table2") IsNot Nothing, "quick memo list shown")
            Check.Contains("常用註一", objBrowser.Node("GridView1").InnerText, "memo shown on the list")
            Check.NotContains("註二", objBrowser.Node("GridView1").InnerText, "memo not shown on the list")
            Check.IsTrue(objBrowser.Enabled("BtnSave") AndAlso objBrowser.Enabled("CBgov_n"), "editing")
            objBrowser.Tick("CBgov_y", False).Click("BtnCancel")
            Check.IsTrue(Not objBrowser.Enabled("BtnSave") AndAlso objBrowser.Node("Table2") Is Nothing, "back to viewing")
            Check.Equal("True", objBrowser.Value("CBgov_y"), "reloaded")
        End Sub

        <Test>
        Public Sub CheckY_NeedsAnAttachment_AndTheUploadedFileIsSavedAndListed()
            OpenAndAdd()
            FillAll().Tick("CBcheck_n", False).Tick("CBcheck_y").Click("BtnSave")
            Check.Contains("所以一定要上傳附件", objBrowser.Alerts())
            objBrowser.AttachFile("FileUploadManagerX1_fuFile", "抽查報告.pdf", Text.Encoding.UTF8.GetBytes("%PDF-1.4 test")).Click("FileUploadManagerX1_btnUpload")
            objBrowser.Click("BtnSave")
            Check.Equal("", objBrowser.Alerts(), "saved")
            Dim strKey As String = Db.Scalar("Select attachFilesCode From RelActEntrustDtl")
            Check.Equal("抽查報告.pdf", Db.Scalar("Select fidName + fidExtension From fileDetail Where fimPK=@p0", strKey), "file saved under the key")
            Check.Contains("抽查報告", objBrowser.Node("FileUploadedList1").InnerText, "file listed")
        End Sub

        <Test>
        Public Sub Approval_LocksTheLineForOthers_AndCanBeTakenBack()
            SaveCase()
            objBrowser.Open(strUrl & "&mod=2").Tick("CBAccPass").PostBack("CBAccPass")
            Check.Contains("審核成功", objBrowser.Alerts())
            Check.Equal("1|" & Format(Now, "yyyy/MM/dd") & "|tester", Db.Scalar("Select PassFlag + '|' + PassDate + '|' + PassUser From RelActEntrustDtl"), "pass stored")
            Check.Equal("1", Db.Scalar("Select AccPassFlag From ficReport6"), "passed to the report")
            objBrowser.Open(strUrl)
            Check.Equal("本筆資料已被會計審核，無法異動。", objBrowser.Value("LBMsg"), "lock message")
            Check.IsTrue(Not objBrowser.Enabled("BtnAdd") AndAlso Not objBrowser.Enabled("BtnEdit") AndAlso Not objBrowser.Enabled("BtnDelete"), "locked")
            objBrowser.Open(strUrl & "&mod=2")
            Check.Equal("", objBrowser.Value("LBMsg"), "no lock for accounting")
            objBrowser.Tick("CBAccPass", False).PostBack("CBAccPass")
            Check.Contains("取消審核成功", objBrowser.Alerts())
            Check.Equal("0", Db.Scalar("Select PassFlag From RelActEntrustDtl"), "taken back")
        End Sub

        <Test>
        Public Sub Approval_OfALineWithoutCase_TakesTheNextEntrustNumber()
            Db.Exec("Insert Into ficEntrustData (prjYear, prjCaseNo) Values (112, 1)")
            objBrowser.Open(strUrl & "&mod=2").Tick("CBAccPass").PostBack("CBAccPass")
            Check.Equal("2", objBrowser.Value("TBPrjCaseNo"), "next number of the entrust cases")
        End Sub

        <Test>
        Public Sub SetAcmWordNum_AppliesTheCaseToTheDocumentsLines()
            Db.AddVoucherLine(5, 2, "A001", "甲公司", "02510101")
            Db.AddVoucherLine(6, 1, "A001", "乙公司", "02510101")
            SaveCase()
            objBrowser.Open(strUrl).Click("btnSetAcmWordNumPayName")
            Check.Contains("動支編號A001整筆資料套用設定成功。", objBrowser.Alerts())
            Check.Equal("2", Db.Scalar("Select Count(*) From RelActEntrustDtl"), "lines of the same payee")
            objBrowser.Click("btnSetAcmWordNum")
            Check.Equal("3", Db.Scalar("Select Count(*) From RelActEntrustDtl R Join ficEntrustData F On LTrim(F.prjYear) + ':' + LTrim(F.prjCaseNo) = R.PrjCaseKeys Where F.gov_y='V'"), "every line of A001")
            Check.Equal("3", Db.Scalar("Select Count(*) From ficReport6"), "report rows")
        End Sub

        <Test>
        Public Sub SharedCase_IsWarnedOf()
            SaveCase()
            Check.Equal("", objBrowser.Value("LBGrpSetMsg"), "one line")
            Db.Exec("Insert Into RelActEntrustDtl (ActKeys, PrjCaseKeys) Values ('112:5:2:0:0:0:0:0:0:0:0:0:5', '112:1')")
            objBrowser.Open(strUrl)
            Check.Contains("本筆資料設定內容有其他核銷資料套用", objBrowser.Value("LBGrpSetMsg"), "shared")
        End Sub

        <Test>
        Public Sub Delete_RemovesTheLinkAndTheReportRow()
            SaveCase()
            objBrowser.Open(strUrl).Click("BtnDelete")
            Check.Contains("資料設定刪除成功。", objBrowser.Alerts())
            Check.Equal("0|0", Db.Scalar("Select Count(*) From RelActEntrustDtl") & "|" & Db.Scalar("Select Count(*) From ficReport6"), "link and report row")
            Check.Equal("False", objBrowser.Value("CBgov_y"), "empty form again")
        End Sub

    End Class

End Namespace
