Namespace Tests

    ''' <summary>Hot_News.aspx and the lists: FrmChooseData, FrmEntrustDataPicker and FrmFileList.</summary>
    Public Class ListTests

        ''' <summary>
        ''' Runner creates a new instance for each test, so every test gets its own Browser and its
        ''' own run of this constructor.
        ''' </summary>
        Private ReadOnly objBrowser As New Browser

        Public Sub New()
            ' Emptying the database here means each test starts from no rows and inserts only what
            ' it checks.
            Db.Clear()
        End Sub

        <Test>
        Public Sub HotNews_RendersItsForm()
            objBrowser.Open("Hot_News.aspx")
            Check.Equal(200, objBrowser.StatusCode, "status")
            Check.IsTrue(objBrowser.Node("form1") IsNot Nothing AndAlso objBrowser.Node("form1").Name = "form", "form")
        End Sub

        <Test>
        Public Sub CasePickers_ListTheYearsSubsidyCases()
            ' One case of year 112 and one of year 111; both pickers are expected to list only the
            ' 112 case.
            Db.Exec("Insert Into ficSubsidyData (prjYear, prjCaseNo, OulName) Values (112, 1, '本年度協會'), (111, 1, '去年度協會')")
            For Each strPage As String In {"FrmChooseData.aspx", "FrmEntrustDataPicker.aspx"}
                ' SignIn runs on every pass of the loop, so each page is opened by a freshly
                ' signed-in browser.
                Dim strList As String = objBrowser.SignIn().Open(strPage).Node("GridView1").InnerText
                Check.Contains("本年度協會", strList, strPage)
                Check.NotContains("去年度協會", strList, strPage)
            Next
        End Sub

        <Test>
        Public Sub FileList_PrintListsTheYearsAttachedFiles()
            Db.AddVoucherLine(5, 1, "A001", "甲公司", "0251")
            ' Of the three links, only K1 is in year 112 and has a fileDetail row. K2 belongs to
            ' year 111, and K3 has no file row, so the printed grid should hold exactly one row.
            Db.Exec("Insert Into RelActEntrustDtl (ActKeys, PrjCaseKeys, attachFilesCode) Values ('112:5:1:0:0:0:0:0:0:0:0:0:5', '112:1', 'K1'), ('111:5:1:0:0:0:0:0:0:0:0:0:5', '111:1', 'K2'), ('112:5:2:0:0:0:0:0:0:0:0:0:5', '112:2', 'K3')")
            Db.Exec("Insert Into fileDetail (fimPK, fidDNo, fidName, fidExtension) Values ('K1', 1, '合約書', '.pdf'), ('K2', 1, '去年的檔', '.doc')")
            objBrowser.SignIn().Open("FrmFileList.aspx").Click("BtnPrint")
            ' The tr[td] filter keeps rows that have data cells and leaves out a header row made
            ' only of th cells.
            Dim objRows = objBrowser.Node("GridView1").SelectNodes(".//tr[td]")
            Check.Equal(1, objRows.Count, "the year's linked files")
            Check.Contains("A001", objRows(0).InnerText, "word number")
            Check.Contains("合約書", objRows(0).InnerText, "file name")
            Check.Contains(".pdf", objRows(0).InnerText, "extension")
        End Sub

    End Class

End Namespace
