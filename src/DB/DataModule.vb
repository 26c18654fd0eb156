Namespace Global.DB.BeltaLor.DAT.DataModule

    ''' <summary>
    ''' Holds only column-name constants, each equal to its own name. This class shares its name
    ''' with the table class in DB.BeltaLor.DAT.DAL, so a file importing both namespaces must
    ''' qualify it.
    ''' </summary>
    Public Class ficEntrustData
        Public Class TableColName
            Public Const prjYear As String = "prjYear"
            Public Const prjCaseNo As String = "prjCaseNo"
            ''' <summary>
            ''' CreatePayDetailTmpDT names its pay column acmPayName, not PayName; its memo column
            ''' is acmMemo, matching the constant below.
            ''' </summary>
            Public Const PayName As String = "PayName"
            Public Const acmMemo As String = "acmMemo"
            Public Const V2Money As String = "V2Money"
            Public Const NoV2MoneyFlag As String = "NoV2MoneyFlag"
            Public Const ContractDate As String = "ContractDate"
            Public Const NoContractDateFlag As String = "NoContractDateFlag"
            Public Const ContractBDate As String = "ContractBDate"
            Public Const NoContractBDateFlag As String = "NoContractBDateFlag"
            Public Const ContractEDate As String = "ContractEDate"
            Public Const NoContractEDateFlag As String = "NoContractEDateFlag"
            Public Const gov_y As String = "gov_y"
            Public Const gov_n As String = "gov_n"
            Public Const auth_a As String = "auth_a"
            Public Const auth_s As String = "auth_s"
            Public Const auth_o As String = "auth_o"
            Public Const report_y As String = "report_y"
            Public Const report_n As String = "report_n"
            Public Const judge_y As String = "judge_y"
            Public Const judge_n As String = "judge_n"
            Public Const proc_s As String = "proc_s"
            Public Const proc_p As String = "proc_p"
            Public Const proc_o As String = "proc_o"
            Public Const check_y As String = "check_y"
            Public Const check_n As String = "check_n"
            Public Const memo1 As String = "memo1"
            ''' <summary>
            ''' The case table has its own Pass columns. SaveReportRow copies the link's Pass
            ''' columns and then F.*, so a report row carries both sets.
            ''' </summary>
            Public Const PassFlag As String = "PassFlag"
            Public Const PassDate As String = "PassDate"
            Public Const PassUser As String = "PassUser"
        End Class
    End Class

    ''' <summary>
    ''' Names for subsidy cases, with OulName where the entrust case has PayName.
    ''' </summary>
    Public Class ficSubsidyData
        Public Class TableColName
            Public Const prjYear As String = "prjYear"
            Public Const prjCaseNo As String = "prjCaseNo"
            Public Const OulName As String = "OulName"
            Public Const acmMemo As String = "acmMemo"
            Public Const subsidy_y As String = "subsidy_y"
            Public Const subsidy_n As String = "subsidy_n"
            Public Const finish_y As String = "finish_y"
            Public Const finish_n As String = "finish_n"
            Public Const bgt_y As String = "bgt_y"
            Public Const bgt_n As String = "bgt_n"
            Public Const unfinishmemo As String = "unfinishmemo"
            Public Const check_y As String = "check_y"
            Public Const check_n As String = "check_n"
            Public Const memo1 As String = "memo1"
            Public Const subsidykind As String = "subsidykind"
            Public Const PassFlag As String = "PassFlag"
            Public Const PassDate As String = "PassDate"
            Public Const PassUser As String = "PassUser"
            ''' <summary>
            ''' Unlike the entrust case, the subsidy case also names PassDTime and ModifyDTime.
            ''' </summary>
            Public Const PassDTime As String = "PassDTime"
            Public Const ModifyDTime As String = "ModifyDTime"
        End Class
    End Class

    Public Class RelActEntrustDtl
        Public Class TableColName
            ''' <summary>
            ''' ActKeys holds the colon-joined key from GetActKeys. PrjCaseKeys holds
            ''' "prjYear:prjCaseNo", the text that the DAL and report joins compare.
            ''' </summary>
            Public Const ActKeys As String = "ActKeys"
            Public Const PrjCaseKeys As String = "PrjCaseKeys"
            ''' <summary>
            ''' SaveReportRow copies neither the Create nor the Modify columns into the report.
            ''' </summary>
            Public Const CreateUser As String = "CreateUser"
            Public Const CreateDTime As String = "CreateDTime"
            Public Const ModifyUser As String = "ModifyUser"
            Public Const ModifyDTime As String = "ModifyDTime"
            Public Const PassFlag As String = "PassFlag"
            Public Const PassDate As String = "PassDate"
            Public Const PassUser As String = "PassUser"
            Public Const PassDTime As String = "PassDTime"
            ''' <summary>
            ''' attachFilesCode is copied into the report row along with the Pass columns.
            ''' </summary>
            Public Const attachFilesCode As String = "attachFilesCode"
        End Class
    End Class

    ''' <summary>
    ''' Same names as the entrust link, so either table can be read with the same constants.
    ''' </summary>
    Public Class RelActSubSidyDtl
        Public Class TableColName
            Public Const ActKeys As String = "ActKeys"
            Public Const PrjCaseKeys As String = "PrjCaseKeys"
            Public Const CreateUser As String = "CreateUser"
            Public Const CreateDTime As String = "CreateDTime"
            Public Const ModifyUser As String = "ModifyUser"
            Public Const ModifyDTime As String = "ModifyDTime"
            Public Const PassFlag As String = "PassFlag"
            Public Const PassDate As String = "PassDate"
            Public Const PassUser As String = "PassUser"
            Public Const PassDTime As String = "PassDTime"
            Public Const attachFilesCode As String = "attachFilesCode"
        End Class
    End Class

    Public Class RelEntrustMemo
        Public Class TableColName
            Public Const ActKeys As String = "ActKeys"
            Public Const PrjCaseKeys As String = "PrjCaseKeys"
            ''' <summary>
            ''' objKeyCols gives this table ActKeys and PrjCaseKeys as its update key. MemoKeys
            ''' serves RelMemoTable.GetSelectDT as a filter and as its default order.
            ''' </summary>
            Public Const MemoKeys As String = "MemoKeys"
        End Class
    End Class

    Public Class RelSubSidyMemo
        Public Class TableColName
            Public Const ActKeys As String = "ActKeys"
            Public Const PrjCaseKeys As String = "PrjCaseKeys"
            Public Const MemoKeys As String = "MemoKeys"
        End Class
    End Class

End Namespace
