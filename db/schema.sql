-- UIBeltaLorWeb database: every table and column the pages, CDCFun and the DB layer use (T-SQL).
-- Dates entered on the screens are kept as 'yyyy/MM/dd' text; times as 'yyyy/MM/dd HH:mm:ss'.

-- Vouchers: main records and their visa (detail) levels.
CREATE TABLE actMain (acmYear SMALLINT NOT NULL, acmNo INT NOT NULL, acmDate DATETIME NULL,
  acmWordNum VARCHAR(30) NULL, acmTopWordNum VARCHAR(30) NULL, acmSourWordNum VARCHAR(30) NULL,
  acmKidNum VARCHAR(20) NULL, acmPayName NVARCHAR(100) NULL, acmMemo NVARCHAR(500) NULL,
  acmWorkDepCode VARCHAR(20) NULL, acmWorkUserNo VARCHAR(20) NULL,
  CONSTRAINT PK_actMain PRIMARY KEY (acmYear, acmNo));
CREATE TABLE actMain1 (acmYear SMALLINT NOT NULL, acmNo INT NOT NULL, acmNo1 INT NOT NULL,
  acmPayName NVARCHAR(100) NULL, acmMemo NVARCHAR(500) NULL, acmWorkUserNo VARCHAR(20) NULL,
  CONSTRAINT PK_actMain1 PRIMARY KEY (acmYear, acmNo, acmNo1));
CREATE TABLE actMain2 (acmYear SMALLINT NOT NULL, acmNo INT NOT NULL, acmNo1 INT NOT NULL, acmNo2 INT NOT NULL,
  acmPayName NVARCHAR(100) NULL,
  CONSTRAINT PK_actMain2 PRIMARY KEY (acmYear, acmNo, acmNo1, acmNo2));
CREATE TABLE actVisa (acmYear SMALLINT NOT NULL, acmNo INT NOT NULL, acvNo INT NOT NULL, acmNoPrv INT NULL,
  acvOutlayYear SMALLINT NULL, acvOutlayCode VARCHAR(20) NULL, acvPlanCode VARCHAR(20) NULL,
  acvMoney DECIMAL(18,2) NULL, acvAdjustMoney DECIMAL(18,2) NULL, acvExchNo VARCHAR(20) NULL, acvMemo NVARCHAR(1000) NULL,
  CONSTRAINT PK_actVisa PRIMARY KEY (acmYear, acmNo, acvNo));
CREATE TABLE actVisa1 (acmYear SMALLINT NOT NULL, acmNo INT NOT NULL, acvNo INT NOT NULL, acmNo1 INT NOT NULL, acvNo1 INT NOT NULL,
  acmNoPrv INT NULL, acvOutlayYear SMALLINT NULL, acvOutlayCode VARCHAR(20) NULL, acvPlanCode VARCHAR(20) NULL,
  acvMoney DECIMAL(18,2) NULL, acvAdjustMoney DECIMAL(18,2) NULL, acvExchNo VARCHAR(20) NULL, acvMemo NVARCHAR(1000) NULL,
  CONSTRAINT PK_actVisa1 PRIMARY KEY (acmYear, acmNo, acvNo, acmNo1, acvNo1));
CREATE TABLE actVisa2 (acmYear SMALLINT NOT NULL, acmNo INT NOT NULL, acvNo INT NOT NULL, acmNo1 INT NOT NULL, acvNo1 INT NOT NULL,
  acmNo2 INT NOT NULL, acvNo2 INT NOT NULL,
  acmNoPrv INT NULL, acvOutlayYear SMALLINT NULL, acvOutlayCode VARCHAR(20) NULL, acvPlanCode VARCHAR(20) NULL,
  acvMoney DECIMAL(18,2) NULL, acvAdjustMoney DECIMAL(18,2) NULL, acvExchNo VARCHAR(20) NULL, acvMemo NVARCHAR(1000) NULL,
  CONSTRAINT PK_actVisa2 PRIMARY KEY (acmYear, acmNo, acvNo, acmNo1, acvNo1, acmNo2, acvNo2));
CREATE TABLE actPay (acmYear SMALLINT NOT NULL, acmNo INT NOT NULL, acmNo1 INT NULL, acpPayYear SMALLINT NOT NULL, acpPayNo INT NOT NULL,
  acpPayName NVARCHAR(100) NULL, acpMemo NVARCHAR(500) NULL,
  CONSTRAINT PK_actPay PRIMARY KEY (acmYear, acmNo, acpPayYear, acpPayNo));
CREATE TABLE actPayVisa (acmYear SMALLINT NOT NULL, acmNo INT NOT NULL, acvNo INT NOT NULL, acmNo1 INT NOT NULL, acvNo1 INT NOT NULL,
  acmNo2 INT NOT NULL, acvNo2 INT NOT NULL, acpPayYear SMALLINT NOT NULL, acpPayNo INT NOT NULL, acvSubNo INT NOT NULL,
  acmNoPrv INT NULL, acvOutlayYear SMALLINT NULL, acvOutlayCode VARCHAR(20) NULL, acvPlanCode VARCHAR(20) NULL,
  acvMoney DECIMAL(18,2) NULL, acvAdjustMoney DECIMAL(18,2) NULL, acvExchNo VARCHAR(20) NULL, acvMemo NVARCHAR(1000) NULL,
  CONSTRAINT PK_actPayVisa PRIMARY KEY (acmYear, acmNo, acvNo, acmNo1, acvNo1, acmNo2, acvNo2, acpPayYear, acpPayNo, acvSubNo));
CREATE TABLE actPayVisa1 (acmYear SMALLINT NOT NULL, acmNo INT NOT NULL, acvNo INT NOT NULL, acmNo1 INT NOT NULL, acvNo1 INT NOT NULL,
  acmNo2 INT NOT NULL, acvNo2 INT NOT NULL, acpPayYear SMALLINT NOT NULL, acpPayNo INT NOT NULL, acvSubNo INT NOT NULL,
  acpPayNo1 INT NOT NULL, acvSubNo1 INT NOT NULL,
  acmNoPrv INT NULL, acvOutlayYear SMALLINT NULL, acvOutlayCode VARCHAR(20) NULL, acvPlanCode VARCHAR(20) NULL,
  acvMoney DECIMAL(18,2) NULL, acvAdjustMoney DECIMAL(18,2) NULL, acvExchNo VARCHAR(20) NULL, acvMemo NVARCHAR(1000) NULL,
  CONSTRAINT PK_actPayVisa1 PRIMARY KEY (acmYear, acmNo, acvNo, acmNo1, acvNo1, acmNo2, acvNo2, acpPayYear, acpPayNo, acvSubNo, acpPayNo1, acvSubNo1));

-- Codes and document groups.
CREATE TABLE codPlanCode (codCodever SMALLINT NOT NULL, plnPlanCode VARCHAR(20) NOT NULL, plnPlanName NVARCHAR(100) NULL,
  CONSTRAINT PK_codPlanCode PRIMARY KEY (codCodever, plnPlanCode));
CREATE TABLE codOutlayCode (codCodever SMALLINT NOT NULL, oulOutlayCode VARCHAR(20) NOT NULL, oulOutlayName NVARCHAR(100) NULL,
  CONSTRAINT PK_codOutlayCode PRIMARY KEY (codCodever, oulOutlayCode));
CREATE TABLE RptGroupWordNum (acmYear SMALLINT NOT NULL, acmWordNum VARCHAR(30) NOT NULL, grpWordNum VARCHAR(30) NULL,
  CONSTRAINT PK_RptGroupWordNum PRIMARY KEY (acmYear, acmWordNum));

-- Menus: a menu's preset mode (URL parameters) for each group, and the users of a group.
CREATE TABLE sysMenuBase (PK_MnuNo VARCHAR(20) NOT NULL, mnuName NVARCHAR(50) NULL,
  CONSTRAINT PK_sysMenuBase PRIMARY KEY (PK_MnuNo));
CREATE TABLE sysGroupData (PK_grpNo INT NOT NULL, PK_MnuNo VARCHAR(20) NOT NULL, mnuMode VARCHAR(200) NULL,
  CONSTRAINT PK_sysGroupData PRIMARY KEY (PK_grpNo, PK_MnuNo));
CREATE TABLE sysUserPower (PK_usrNo SMALLINT NOT NULL, PK_grpNo INT NOT NULL,
  CONSTRAINT PK_sysUserPower PRIMARY KEY (PK_usrNo, PK_grpNo));

-- Entrusted-project (report flag 6) and subsidy (report flag 7) cases.
CREATE TABLE ficEntrustData (prjYear SMALLINT NOT NULL, prjCaseNo INT NOT NULL, prjCaseNum VARCHAR(20) NULL,
  PayName NVARCHAR(100) NULL, acmMemo NVARCHAR(1000) NULL, PlanName NVARCHAR(100) NULL,
  AcpPayMoney DECIMAL(18,2) NULL, VisaMoney DECIMAL(18,2) NULL, ReserveMoney DECIMAL(18,2) NULL, TotalMoney DECIMAL(18,2) NULL,
  V2Money INT NULL, NoV2MoneyFlag VARCHAR(1) NULL,
  ContractDate VARCHAR(10) NULL, NoContractDateFlag VARCHAR(1) NULL, ContractBDate VARCHAR(10) NULL, NoContractBDateFlag VARCHAR(1) NULL,
  ContractEDate VARCHAR(10) NULL, NoContractEDateFlag VARCHAR(1) NULL, ContractEDateMemo NVARCHAR(200) NULL,
  gov_y VARCHAR(2) NULL, gov_n VARCHAR(2) NULL, auth_a VARCHAR(2) NULL, auth_s VARCHAR(2) NULL, auth_o VARCHAR(2) NULL,
  report_y VARCHAR(2) NULL, report_n VARCHAR(2) NULL, judge_y VARCHAR(2) NULL, judge_n VARCHAR(2) NULL,
  proc_s VARCHAR(2) NULL, proc_p VARCHAR(2) NULL, proc_o NVARCHAR(200) NULL, check_y VARCHAR(2) NULL, check_n VARCHAR(2) NULL,
  memo1 NVARCHAR(1000) NULL, PassFlag VARCHAR(1) NULL, PassDate VARCHAR(10) NULL, PassUser NVARCHAR(50) NULL,
  CONSTRAINT PK_ficEntrustData PRIMARY KEY (prjYear, prjCaseNo));
CREATE TABLE ficSubsidyData (prjYear SMALLINT NOT NULL, prjCaseNo INT NOT NULL, prjCaseNum VARCHAR(20) NULL,
  OulName NVARCHAR(100) NULL, acmMemo NVARCHAR(1000) NULL, PlanName NVARCHAR(100) NULL,
  subsidy_y VARCHAR(2) NULL, subsidy_n VARCHAR(2) NULL, PayMoney DECIMAL(18,2) NULL, KeepMoney DECIMAL(18,2) NULL, TotalMoney DECIMAL(18,2) NULL,
  finish_y VARCHAR(2) NULL, finish_n VARCHAR(2) NULL, bgt_y VARCHAR(2) NULL, bgt_n VARCHAR(2) NULL, unfinishmemo NVARCHAR(500) NULL,
  ReturnMoney DECIMAL(18,2) NULL, markdate VARCHAR(10) NULL, check_y VARCHAR(2) NULL, check_n VARCHAR(2) NULL,
  memo1 NVARCHAR(1000) NULL, subsidykind VARCHAR(1) NULL,
  PassFlag VARCHAR(1) NULL, PassDate VARCHAR(10) NULL, PassUser NVARCHAR(50) NULL, PassDTime VARCHAR(19) NULL, ModifyDTime VARCHAR(19) NULL,
  CONSTRAINT PK_ficSubsidyData PRIMARY KEY (prjYear, prjCaseNo));

-- A voucher line's case (ActKeys: the thirteen-part line key; PrjCaseKeys: prjYear:prjCaseNo).
CREATE TABLE RelActEntrustDtl (ActKeys VARCHAR(100) NOT NULL, PrjCaseKeys VARCHAR(30) NOT NULL,
  PassFlag VARCHAR(1) NULL, PassDate VARCHAR(10) NULL, PassDTime VARCHAR(19) NULL, PassUser NVARCHAR(50) NULL,
  attachFilesCode VARCHAR(50) NULL, AutoSaveFlag VARCHAR(1) NULL,
  CreateUser NVARCHAR(50) NULL, CreateDTime VARCHAR(19) NULL, ModifyUser NVARCHAR(50) NULL, ModifyDTime VARCHAR(19) NULL,
  CONSTRAINT PK_RelActEntrustDtl PRIMARY KEY (ActKeys));
CREATE TABLE RelActSubSidyDtl (ActKeys VARCHAR(100) NOT NULL, PrjCaseKeys VARCHAR(30) NOT NULL,
  PassFlag VARCHAR(1) NULL, PassDate VARCHAR(10) NULL, PassDTime VARCHAR(19) NULL, PassUser NVARCHAR(50) NULL,
  attachFilesCode VARCHAR(50) NULL, AutoSaveFlag VARCHAR(1) NULL,
  CreateUser NVARCHAR(50) NULL, CreateDTime VARCHAR(19) NULL, ModifyUser NVARCHAR(50) NULL, ModifyDTime VARCHAR(19) NULL,
  CONSTRAINT PK_RelActSubSidyDtl PRIMARY KEY (ActKeys));

-- Memos (註) and the memos picked for a voucher line (MemoKeys: memoYear:memoNo).
CREATE TABLE ficEntrustMemo (memoYear SMALLINT NOT NULL, memoNo INT NOT NULL, memoAliasNo INT NULL, memo NVARCHAR(1000) NULL,
  memoShowFlag VARCHAR(1) NULL, memoShareFlag VARCHAR(1) NULL, memoEditFlag VARCHAR(1) NULL, memoDelFlag VARCHAR(1) NULL,
  memoCreateUser NVARCHAR(50) NULL, memoCreateDTime VARCHAR(19) NULL, memoModifyUser NVARCHAR(50) NULL, memoModifyDTime VARCHAR(19) NULL,
  CONSTRAINT PK_ficEntrustMemo PRIMARY KEY (memoYear, memoNo));
CREATE TABLE ficSubsidyMemo (memoYear SMALLINT NOT NULL, memoNo INT NOT NULL, memoAliasNo INT NULL, memo NVARCHAR(1000) NULL,
  memoShowFlag VARCHAR(1) NULL, memoShareFlag VARCHAR(1) NULL, memoEditFlag VARCHAR(1) NULL, memoDelFlag VARCHAR(1) NULL,
  memoCreateUser NVARCHAR(50) NULL, memoCreateDTime VARCHAR(19) NULL, memoModifyUser NVARCHAR(50) NULL, memoModifyDTime VARCHAR(19) NULL,
  CONSTRAINT PK_ficSubsidyMemo PRIMARY KEY (memoYear, memoNo));
CREATE TABLE RelEntrustMemo (ActKeys VARCHAR(100) NOT NULL, PrjCaseKeys VARCHAR(30) NOT NULL, MemoKeys VARCHAR(30) NOT NULL,
  CONSTRAINT PK_RelEntrustMemo PRIMARY KEY (ActKeys, PrjCaseKeys, MemoKeys));
CREATE TABLE RelSubSidyMemo (ActKeys VARCHAR(100) NOT NULL, PrjCaseKeys VARCHAR(30) NOT NULL, MemoKeys VARCHAR(30) NOT NULL,
  CONSTRAINT PK_RelSubSidyMemo PRIMARY KEY (ActKeys, PrjCaseKeys, MemoKeys));

-- Report rows of each voucher line: the line's pass data, then the columns of its case.
CREATE TABLE ficReport6 (ActKeys VARCHAR(100) NOT NULL, PrjCaseKeys VARCHAR(30) NOT NULL,
  AccPassFlag VARCHAR(1) NULL, AccPassDate VARCHAR(10) NULL, AccPassUser NVARCHAR(50) NULL, attachFilesCode VARCHAR(50) NULL,
  prjYear SMALLINT NOT NULL, prjCaseNo INT NOT NULL, prjCaseNum VARCHAR(20) NULL,
  PayName NVARCHAR(100) NULL, acmMemo NVARCHAR(1000) NULL, PlanName NVARCHAR(100) NULL,
  AcpPayMoney DECIMAL(18,2) NULL, VisaMoney DECIMAL(18,2) NULL, ReserveMoney DECIMAL(18,2) NULL, TotalMoney DECIMAL(18,2) NULL,
  V2Money INT NULL, NoV2MoneyFlag VARCHAR(1) NULL,
  ContractDate VARCHAR(10) NULL, NoContractDateFlag VARCHAR(1) NULL, ContractBDate VARCHAR(10) NULL, NoContractBDateFlag VARCHAR(1) NULL,
  ContractEDate VARCHAR(10) NULL, NoContractEDateFlag VARCHAR(1) NULL, ContractEDateMemo NVARCHAR(200) NULL,
  gov_y VARCHAR(2) NULL, gov_n VARCHAR(2) NULL, auth_a VARCHAR(2) NULL, auth_s VARCHAR(2) NULL, auth_o VARCHAR(2) NULL,
  report_y VARCHAR(2) NULL, report_n VARCHAR(2) NULL, judge_y VARCHAR(2) NULL, judge_n VARCHAR(2) NULL,
  proc_s VARCHAR(2) NULL, proc_p VARCHAR(2) NULL, proc_o NVARCHAR(200) NULL, check_y VARCHAR(2) NULL, check_n VARCHAR(2) NULL,
  memo1 NVARCHAR(1000) NULL, PassFlag VARCHAR(1) NULL, PassDate VARCHAR(10) NULL, PassUser NVARCHAR(50) NULL,
  CONSTRAINT PK_ficReport6 PRIMARY KEY (ActKeys));
CREATE TABLE ficReport7 (ActKeys VARCHAR(100) NOT NULL, PrjCaseKeys VARCHAR(30) NOT NULL,
  AccPassFlag VARCHAR(1) NULL, AccPassDate VARCHAR(10) NULL, AccPassUser NVARCHAR(50) NULL, attachFilesCode VARCHAR(50) NULL,
  prjYear SMALLINT NOT NULL, prjCaseNo INT NOT NULL, prjCaseNum VARCHAR(20) NULL,
  OulName NVARCHAR(100) NULL, acmMemo NVARCHAR(1000) NULL, PlanName NVARCHAR(100) NULL,
  subsidy_y VARCHAR(2) NULL, subsidy_n VARCHAR(2) NULL, PayMoney DECIMAL(18,2) NULL, KeepMoney DECIMAL(18,2) NULL, TotalMoney DECIMAL(18,2) NULL,
  finish_y VARCHAR(2) NULL, finish_n VARCHAR(2) NULL, bgt_y VARCHAR(2) NULL, bgt_n VARCHAR(2) NULL, unfinishmemo NVARCHAR(500) NULL,
  ReturnMoney DECIMAL(18,2) NULL, markdate VARCHAR(10) NULL, check_y VARCHAR(2) NULL, check_n VARCHAR(2) NULL,
  memo1 NVARCHAR(1000) NULL, subsidykind VARCHAR(1) NULL,
  PassFlag VARCHAR(1) NULL, PassDate VARCHAR(10) NULL, PassUser NVARCHAR(50) NULL, PassDTime VARCHAR(19) NULL, ModifyDTime VARCHAR(19) NULL,
  CONSTRAINT PK_ficReport7 PRIMARY KEY (ActKeys));

-- Attached files: uploaded (temp) and saved, grouped by a key (fimPK).
CREATE TABLE fileDetailTemp (fimPK VARCHAR(50) NOT NULL, fidDNo INT NOT NULL, fidName NVARCHAR(255) NULL, fidExtension NVARCHAR(20) NULL,
  fidSize INT NULL, fidPath NVARCHAR(500) NULL, CreateUserName NVARCHAR(50) NULL, CreateUserNo INT NULL, CreateDTime VARCHAR(19) NULL,
  CONSTRAINT PK_fileDetailTemp PRIMARY KEY (fimPK, fidDNo));
CREATE TABLE fileDetail (fimPK VARCHAR(50) NOT NULL, fidDNo INT NOT NULL, fidName NVARCHAR(255) NULL, fidExtension NVARCHAR(20) NULL,
  fidSize INT NULL, fidPath NVARCHAR(500) NULL, CreateUserName NVARCHAR(50) NULL, CreateUserNo INT NULL, CreateDTime VARCHAR(19) NULL,
  CONSTRAINT PK_fileDetail PRIMARY KEY (fimPK, fidDNo));
