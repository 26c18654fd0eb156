' Stand-in for the Sys.FileUploadManager attachment library: upload control, uploaded-file list and the fileDetailTemp/fileDetail tables.
Namespace Sys.FileUploadManager

    Public Class FileUploadManagerData
        Public Property CreateUserName As String
        Public Property CreateUserNo As Integer
    End Class

    Namespace DataAccessLayer.TableModel.SysTable

        Public Class fileDetailTemp
            Public Shared Function GetDataTable(ByVal parKey As String) As DataTable
                Return GetKeyFiles("fileDetailTemp", parKey)
            End Function

            Friend Shared Function GetKeyFiles(ByVal parTableName As String, ByVal parKey As String) As DataTable
                Dim objParams As New MyDBTools.DBBaseTool.ParameterCollection
                objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parKey", parKey & "", SqlDbType.VarChar))
                Return MyDBTools.DBSQLTool.GetDBTable("Select fimPK, fidDNo, fidName, fidExtension, fidSize, fidPath, CreateUserName, CreateUserNo, CreateDTime From " & parTableName & " Where fimPK=@parKey Order By fidDNo", objParams)
            End Function
        End Class

        Public Class fileDetail
            Public Shared Function GetDataTable(ByVal parKey As String) As DataTable
                Return fileDetailTemp.GetKeyFiles("fileDetail", parKey)
            End Function
        End Class

    End Namespace

    Namespace ServerControl

        Public Class FileUploadManagerX
            Inherits CompositeControl

            Private objFileUpload As FileUpload
            Private WithEvents objBtnUpload As Button

            Public Property Key As String
                Get
                    Return ViewState("Key") & ""
                End Get
                Set(ByVal value As String)
                    ViewState("Key") = value
                End Set
            End Property

            Public Sub Start()
                Key = Guid.NewGuid.ToString("N")
            End Sub

            Public Sub LoadKey(ByVal parKey As String)
                Key = parKey
            End Sub

            Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
                Get
                    Return HtmlTextWriterTag.Div
                End Get
            End Property

            Protected Overrides Sub CreateChildControls()
                Controls.Clear()
                objFileUpload = New FileUpload With {.ID = "fuFile"}
                objBtnUpload = New Button With {.ID = "btnUpload", .Text = "上傳", .CausesValidation = False}
                Controls.Add(objFileUpload)
                Controls.Add(objBtnUpload)
            End Sub

            Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
                MyBase.OnPreRender(e)
                If Page IsNot Nothing AndAlso Page.Form IsNot Nothing AndAlso Page.Form.Enctype = "" Then Page.Form.Enctype = "multipart/form-data"
            End Sub

            Private Sub objBtnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles objBtnUpload.Click
                If Not objFileUpload.HasFile Then Return
                If Key = "" Then Start()
                Dim strFileName As String = objFileUpload.PostedFile.FileName & ""
                strFileName = strFileName.Substring(Math.Max(strFileName.LastIndexOf("\"c), strFileName.LastIndexOf("/"c)) + 1)
                Dim strExt As String = Path.GetExtension(strFileName)

                Dim objParams As New MyDBTools.DBBaseTool.ParameterCollection
                objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parKey", Key, SqlDbType.VarChar))
                Dim intNo As Integer = Math.Max(Val(MyDBTools.DBSQLTool.GetDBVal("Select Max(fidDNo) From fileDetailTemp Where fimPK=@parKey", objParams)),
                                                Val(MyDBTools.DBSQLTool.GetDBVal("Select Max(fidDNo) From fileDetail Where fimPK=@parKey", objParams))) + 1

                Dim strRoot As String = MyWebTools.ConfigTool.GetAppSettingVal("FileUploadPath")
                If strRoot = "" Then strRoot = "~/App_Data/upload"
                If strRoot.StartsWith("~") Then strRoot = Page.Server.MapPath(strRoot)
                Dim strDir As String = Path.Combine(strRoot, Key)
                Directory.CreateDirectory(strDir)
                Dim strPath As String = Path.Combine(strDir, intNo & strExt)
                objFileUpload.PostedFile.SaveAs(strPath)

                Dim dtFile As New DataTable
                With dtFile.Columns
                    .Add("fimPK", GetType(String)) : .Add("fidDNo", GetType(Integer)) : .Add("fidName", GetType(String))
                    .Add("fidExtension", GetType(String)) : .Add("fidSize", GetType(Integer)) : .Add("fidPath", GetType(String))
                    .Add("CreateDTime", GetType(String))
                End With
                dtFile.Rows.Add(Key, intNo, Path.GetFileNameWithoutExtension(strFileName), strExt, objFileUpload.PostedFile.ContentLength, strPath, Now.ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))
                MyAutoUpdateDBData.AutoUpdateDB.UpdateDataToDB("fileDetailTemp", New String() {"fimPK", "fidDNo"}, dtFile)
            End Sub

            ' Moves the key's uploaded files from fileDetailTemp to fileDetail in the caller's transaction.
            Public Sub Save(ByVal parData As FileUploadManagerData, ByVal parTrans As SqlTransaction)
                If Key = "" Then Return
                Dim objParams As New MyDBTools.DBBaseTool.ParameterCollection
                With objParams
                    .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parKey", Key, SqlDbType.VarChar))
                    .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parUserName", parData.CreateUserName, SqlDbType.NVarChar))
                    .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parUserNo", parData.CreateUserNo, SqlDbType.Int))
                End With
                MyDBTools.DBSQLTool.ExecSql("Insert Into fileDetail (fimPK, fidDNo, fidName, fidExtension, fidSize, fidPath, CreateUserName, CreateUserNo, CreateDTime)" &
                                            " Select fimPK, fidDNo, fidName, fidExtension, fidSize, fidPath, @parUserName, @parUserNo, CreateDTime From fileDetailTemp Where fimPK=@parKey", objParams, parTrans.Connection, parTrans)
                objParams.RemoveRange(1, 2)
                MyDBTools.DBSQLTool.ExecSql("Delete From fileDetailTemp Where fimPK=@parKey", objParams, parTrans.Connection, parTrans)
            End Sub

            Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
                MyBase.RenderContents(writer)
                If Key = "" Then Return
                Dim dtFiles As DataTable = DataAccessLayer.TableModel.SysTable.fileDetailTemp.GetDataTable(Key)
                dtFiles.Merge(DataAccessLayer.TableModel.SysTable.fileDetail.GetDataTable(Key))
                FileUploadedList.RenderFileList(writer, dtFiles)
            End Sub

        End Class

        Public Class FileUploadedList
            Inherits WebControl

            Public Property Key As String
                Get
                    Return ViewState("Key") & ""
                End Get
                Set(ByVal value As String)
                    ViewState("Key") = value
                End Set
            End Property

            Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
                Get
                    Return HtmlTextWriterTag.Div
                End Get
            End Property

            Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
                If Key = "" Then Return
                RenderFileList(writer, DataAccessLayer.TableModel.SysTable.fileDetail.GetDataTable(Key))
            End Sub

            Friend Shared Sub RenderFileList(ByVal writer As HtmlTextWriter, ByVal parDT As DataTable)
                If parDT.Rows.Count = 0 Then Return
                writer.Write("<ul>")
                For Each objRow As DataRow In parDT.Rows
                    writer.Write("<li>" & HttpUtility.HtmlEncode(objRow("fidName") & "" & objRow("fidExtension")) & "</li>")
                Next
                writer.Write("</ul>")
            End Sub

        End Class

    End Namespace

End Namespace
