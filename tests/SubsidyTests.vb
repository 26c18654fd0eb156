Namespace Tests

    ''' <summary>FrmSubsidyData.aspx, driven over HTTP as a browser posts it.</summary>
    Public Class SubsidyTests

        ''' <summary>
        ''' ActKeys under which the link, memo and report rows of the constructor's voucher line are
        ''' looked up.
        ''' </summary>
        Private Const strActKeys As String = "112:7:1:0:0:0:0:0:0:0:0:0:7"
        Private ReadOnly strUrl As String = "FrmSubsidyData.aspx?acmYear=112&acmNo=7&acvNo=1&acmNoPrv=7&acmWordNum=B001&acmPayName=" & Uri.EscapeDataString("丙協會") & "&acmMemo=" & Uri.EscapeDataString("補助摘要")
        Private ReadOnly objBrowser As New Browser

        ''' <summary>
        ''' Every test starts signed in, with one voucher line and one subsidy quick memo whose show
        ''' flag '1' lets the edit page list it.
        ''' </summary>
        Public Sub New()
            Db.Clear()
            Db.AddVoucherLine(7, 1, "B001", "丙協會", "0401")
            Db.Exec("Insert Into ficSubsidyMemo (memoYear, memoNo, memoAliasNo, memo, memoShowFlag) Values (112, 1, 1, '補助常用註', '1')")
            objBrowser.SignIn()
        End Sub

        ''' <summary>
        ''' Saves a case with the three yes boxes and the subsidy kind ticked, linked to memo 112:1.
        ''' An empty alert text means the save passed its checks.
        ''' </summary>
        Private Sub SaveCase()
            objBrowser.Open(strUrl).Click("BtnAdd")
            objBrowser.Tick("CBfinish_y").Tick("CBbgt_y").Tick("CBcheck_y").Tick("CBsubsidykind").SetText("TBMemoKeys", "112:1").Click("BtnSave")
            Check.Equal("", objBrowser.Alerts(), "save")
        End Sub

        <Test>
        Public Sub Open_ShowsThePayeeAndMemoOfTheUrl()
            objBrowser.Open(strUrl)
            ' The label adds -0-0 to the word number from the URL.
            Check.Equal("B001-0-0", objBrowser.Value("LBAcmWordNum"), "document")
            Check.Equal("丙協會|補助摘要", objBrowser.Value("TBOulName") & "|" & objBrowser.Value("TBacmMemo"), "payee and memo")
            ' B<C> must come back as the same characters, so the page shows it as text rather than
            ' markup.
            objBrowser.Open(strUrl.Replace("B001", Uri.EscapeDataString("B<C>")))
            Check.Equal("B<C>-0-0", objBrowser.Value("LBAcmWordNum"), "document number shown as text")
        End Sub

        <Test>
        Public Sub Save_ChecksTheRequiredPartsAndTheirReasons()
            ' Saving with none of the three choices made must name all three.
            objBrowser.Open(strUrl).Click("BtnAdd").Click("BtnSave")
            Dim strAlert As String = objBrowser.Alerts()
            For Each strPart As String In {"(1).請設定「定計畫執行情形」", "(2).請設定「是否納入受補助單位預算」", "(3).請設定「是否派員就地抽查」"}
                Check.Contains(strPart, strAlert)
            Next
            ' Choosing no, not finished or no check instead requires reasons, and nothing may be
            ' stored until they are given.
            objBrowser.Tick("CBfinish_n").Tick("CBbgt_n").Tick("CBcheck_n").Click("BtnSave")
            strAlert = objBrowser.Alerts()
            For Each strPart As String In {"(1).因為「計畫執行情形」選「未完成」", "(2).因為「是否納入受補助單位預算」選「否」", "(3).因為「是否派員就地抽查」選「否」"}
                Check.Contains(strPart, strAlert)
            Next
            Check.Equal("0", Db.Scalar("Select Count(*) From ficSubsidyData"), "nothing written")
            objBrowser.SetText("TBunfinishmemo", "延後").SetText("TBmemo1", "說明").Click("BtnSave")
            Check.Equal("", objBrowser.Alerts(), "saved with the reasons")
        End Sub

        <Test>
        Public Sub Save_WritesCaseLinkMemosAndReport_AndReopeningShowsThem()
            SaveCase()
            ' The first case of year 112 gets number 1, and each ticked box is stored as V.
            Check.Equal("丙協會|V|V|1", Db.Scalar("Select OulName + '|' + finish_y + '|' + check_y + '|' + subsidykind From ficSubsidyData Where prjYear=112 And prjCaseNo=1"), "case")
            Check.Equal("112:1", Db.Scalar("Select PrjCaseKeys From RelActSubSidyDtl Where ActKeys=@p0", strActKeys), "link")
            Check.Equal("112:1", Db.Scalar("Select MemoKeys From RelSubSidyMemo Where ActKeys=@p0", strActKeys), "memo")
            Check.Equal("丙協會", Db.Scalar("Select OulName From ficReport7 Where ActKeys=@p0", strActKeys), "report row")
            objBrowser.Open(strUrl)
            Check.Equal("1|True|True|112:1", objBrowser.Value("TBPrjCaseNo") & "|" & objBrowser.Value("CBfinish_y") & "|" & objBrowser.Value("CBsubsidykind") & "|" & objBrowser.Value("TBMemoKeys"), "shown again")
        End Sub

        <Test>
        Public Sub Save_WithTheReportSettingOff_WritesNoReportRow()
            ' Turns SendFicDataToReportTable off in src/web.config, relative to the working
            ' directory. The pause gives the web application time to reload, and signing in again
            ' is needed because the reload can drop the session.
            Dim strConfig As String = IO.File.ReadAllText("src/web.config")
            IO.File.WriteAllText("src/web.config", strConfig.Replace("""SendFicDataToReportTable"" value=""1""", """SendFicDataToReportTable"" value=""0"""))
            Try
                Threading.Thread.Sleep(2000)
                objBrowser.SignIn()
                SaveCase()
                Check.Equal("1|0", Db.Scalar("Select Count(*) From RelActSubSidyDtl") & "|" & Db.Scalar("Select Count(*) From ficReport7"), "link saved, no report row")
            Finally
                IO.File.WriteAllText("src/web.config", strConfig)
                Threading.Thread.Sleep(2000)
            End Try
        End Sub

        <Test>
        Public Sub Edit_ShowsTheQuickMemoList_AndAnUploadedFileIsSavedAndListed()
            SaveCase()
            objBrowser.Open(strUrl).Click("BtnEdit")
            Check.Contains("補助常用註", objBrowser.Node("GridView1").InnerText, "quick memo list")
            ' Uploads a three-byte file, then saves, and the file must appear in
            ' FileUploadedList1.
            objBrowser.AttachFile("FileUploadManagerX1_fuFile", "核銷清單.xls", New Byte() {1, 2, 3}).Click("FileUploadManagerX1_btnUpload").Click("BtnSave")
            Check.Equal("", objBrowser.Alerts(), "saved")
            Check.Contains("核銷清單", objBrowser.Node("FileUploadedList1").InnerText, "file listed")
            objBrowser.Click("BtnEdit").Click("BtnCancel")
            ' Cancel must reload the page in view mode, with Save disabled and the quick memo grid
            ' gone.
            Check.IsTrue(Not objBrowser.Enabled("BtnSave") AndAlso objBrowser.Node("GridView1") Is Nothing, "Cancel reloads")
        End Sub

        <Test>
        Public Sub Approval_LocksTheLineForOthers_AndCanBeTakenBack()
            SaveCase()
            ' Ticking CBAccPass posts back at once. With mod=2, that stores PassFlag 1 and the
            ' approving user.
            objBrowser.Open(strUrl & "&mod=2").Tick("CBAccPass").PostBack("CBAccPass")
            Check.Contains("審核成功", objBrowser.Alerts())
            Check.Equal("1|tester", Db.Scalar("Select PassFlag + '|' + PassUser From RelActSubSidyDtl"), "pass stored")
            ' Without mod, an approved line must show the lock message and disable Edit and
            ' Delete.
            objBrowser.Open(strUrl)
            Check.Equal("本筆資料已被會計審核，無法異動。", objBrowser.Value("LBMsg"), "lock message")
            Check.IsTrue(Not objBrowser.Enabled("BtnEdit") AndAlso Not objBrowser.Enabled("BtnDelete"), "locked")
            objBrowser.Open(strUrl & "&mod=2").Tick("CBAccPass", False).PostBack("CBAccPass")
            Check.Contains("取消審核成功", objBrowser.Alerts())
            Check.Equal("0", Db.Scalar("Select PassFlag From RelActSubSidyDtl"), "taken back")
        End Sub

        <Test>
        Public Sub SetAcmWordNum_LinksTheDocumentsLinesToTheCase()
            Db.AddVoucherLine(7, 2, "B001", "丙協會", "0401")
            Db.AddVoucherLine(8, 1, "B001", "戊學會", "0401")
            SaveCase()
            ' Applying by word number and payee links 7:1 and 7:2 to case 112:1. Applying by word
            ' number alone adds 8:1, giving three links and three report rows.
            objBrowser.Open(strUrl).Click("btnSetAcmWordNumPayName")
            Check.Contains("動支編號B001整筆資料套用設定成功。", objBrowser.Alerts())
            Check.Equal("2", Db.Scalar("Select Count(*) From RelActSubSidyDtl Where PrjCaseKeys='112:1'"), "lines of the same payee")
            Check.Contains("本筆資料設定內容有其他核銷資料套用", objBrowser.Value("LBGrpSetMsg"), "shared case warned of")
            objBrowser.Click("btnSetAcmWordNum")
            Check.Equal("3|3", Db.Scalar("Select Count(*) From RelActSubSidyDtl Where PrjCaseKeys='112:1'") & "|" & Db.Scalar("Select Count(*) From ficReport7"), "every line of B001")
        End Sub

        <Test>
        Public Sub SetAcmWordNum_OfALineWithoutCase_MakesANewSubsidyCase()
            ' Case 1 belongs to another payee and the line has no case yet, so applying must
            ' create case 2 from the form and leave case 1 unchanged.
            Db.Exec("Insert Into ficSubsidyData (prjYear, prjCaseNo, OulName) Values (112, 1, '丁基金會')")
            objBrowser.Open(strUrl & "&mod=2").Tick("CBAccPass").PostBack("CBAccPass").Click("btnSetAcmWordNum")
            Check.Contains("整筆資料套用設定成功", objBrowser.Alerts())
            Check.Equal("112:2|丙協會|丁基金會", Db.Scalar("Select PrjCaseKeys From RelActSubSidyDtl") & "|" & Db.Scalar("Select OulName From ficSubsidyData Where prjCaseNo=2") & "|" & Db.Scalar("Select OulName From ficSubsidyData Where prjCaseNo=1"), "a new case of the form, the other case kept")
        End Sub

        <Test>
        Public Sub Delete_RemovesTheLinkAndTheReportRow()
            SaveCase()
            objBrowser.Open(strUrl).Click("BtnDelete")
            Check.Contains("資料設定刪除成功。", objBrowser.Alerts())
            ' Deleting must remove both the link and the report row written by SaveCase.
            Check.Equal("0|0", Db.Scalar("Select Count(*) From RelActSubSidyDtl") & "|" & Db.Scalar("Select Count(*) From ficReport7"), "link and report row")
        End Sub

    End Class

End Namespace
