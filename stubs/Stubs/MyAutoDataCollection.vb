' Stand-in for the MyAutoDataCollection library: moves values between "ctl_" controls and DataTable columns (column from the ColName attribute, else the ID without "ctl_").
Namespace MyAutoDataCollection.CollectByAttributes

    Public Class SingleData

        Public Shared Sub SetDataToCtrl(ByVal parContainer As Control, ByVal parRow As DataRow)
            For Each objCtrl As Control In GetDataCtrls(parContainer)
                Dim strCol As String = GetColName(objCtrl)
                If Not parRow.Table.Columns.Contains(strCol) Then Continue For
                Dim objVal As Object = parRow(strCol)
                If TypeOf objCtrl Is CheckBox Then
                    CType(objCtrl, CheckBox).Checked = IsCheckedVal(objVal)
                ElseIf TypeOf objCtrl Is ListControl Then
                    MyWebTools.ObjCtrlTool.SelectListVal(CType(objCtrl, ListControl), objVal & "")
                ElseIf TypeOf objCtrl Is HiddenField Then
                    CType(objCtrl, HiddenField).Value = objVal & ""
                ElseIf TypeOf objCtrl Is ITextControl Then
                    CType(objCtrl, ITextControl).Text = objVal & ""
                ElseIf TypeOf objCtrl Is HtmlInputControl Then
                    CType(objCtrl, HtmlInputControl).Value = objVal & ""
                End If
            Next
        End Sub

        ' Adds one new row to parDT from the controls.
        Public Shared Sub CollectData(ByVal parContainer As Control, ByVal parDT As DataTable)
            Dim objRow As DataRow = parDT.NewRow
            For Each objCtrl As Control In GetDataCtrls(parContainer)
                Dim strCol As String = GetColName(objCtrl)
                If Not parDT.Columns.Contains(strCol) Then Continue For
                Dim objCol As DataColumn = parDT.Columns(strCol)
                If TypeOf objCtrl Is CheckBox Then
                    Dim blnChecked As Boolean = CType(objCtrl, CheckBox).Checked
                    If objCol.DataType Is GetType(String) Then
                        objRow(objCol) = IIf(blnChecked, "1", "0")
                    ElseIf objCol.DataType Is GetType(Boolean) Then
                        objRow(objCol) = blnChecked
                    Else
                        objRow(objCol) = Convert.ChangeType(IIf(blnChecked, 1, 0), objCol.DataType)
                    End If
                Else
                    Dim strText As String
                    If TypeOf objCtrl Is ListControl Then
                        strText = CType(objCtrl, ListControl).SelectedValue & ""
                    ElseIf TypeOf objCtrl Is HiddenField Then
                        strText = CType(objCtrl, HiddenField).Value & ""
                    ElseIf TypeOf objCtrl Is ITextControl Then
                        strText = CType(objCtrl, ITextControl).Text & ""
                    ElseIf TypeOf objCtrl Is HtmlInputControl Then
                        strText = CType(objCtrl, HtmlInputControl).Value & ""
                    Else
                        Continue For
                    End If
                    If objCol.DataType Is GetType(String) Then
                        objRow(objCol) = strText
                    ElseIf Trim(strText) = "" Then
                        objRow(objCol) = DBNull.Value
                    ElseIf objCol.DataType Is GetType(Date) Then
                        Dim objDate As Object = ToolsFun.WebDateFun.StrToDate(strText, 1)
                        objRow(objCol) = IIf(objDate Is Nothing, DBNull.Value, objDate)
                    Else
                        objRow(objCol) = Convert.ChangeType(Trim(strText), objCol.DataType)
                    End If
                End If
            Next
            parDT.Rows.Add(objRow)
        End Sub

        Private Shared Function GetDataCtrls(ByVal parContainer As Control) As List(Of Control)
            Dim lstCtrls As New List(Of Control)
            If parContainer Is Nothing Then Return lstCtrls
            For Each objChild As Control In parContainer.Controls
                If (objChild.ID & "").StartsWith("ctl_", StringComparison.OrdinalIgnoreCase) Then lstCtrls.Add(objChild)
                lstCtrls.AddRange(GetDataCtrls(objChild))
            Next
            Return lstCtrls
        End Function

        Private Shared Function GetColName(ByVal parCtrl As Control) As String
            Dim strCol As String = ""
            If TypeOf parCtrl Is WebControl Then
                strCol = CType(parCtrl, WebControl).Attributes("ColName") & ""
            ElseIf TypeOf parCtrl Is HtmlControl Then
                strCol = CType(parCtrl, HtmlControl).Attributes("ColName") & ""
            End If
            If strCol = "" Then strCol = parCtrl.ID.Substring(4)
            Return strCol
        End Function

        Private Shared Function IsCheckedVal(ByVal parVal As Object) As Boolean
            If parVal Is Nothing OrElse IsDBNull(parVal) Then Return False
            If TypeOf parVal Is Boolean Then Return CBool(parVal)
            Dim strVal As String = Trim(parVal & "")
            Return strVal = "1" OrElse String.Equals(strVal, "True", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(strVal, "V", StringComparison.OrdinalIgnoreCase)
        End Function

    End Class

End Namespace
