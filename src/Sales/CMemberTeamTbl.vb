' Loads one member and everyone below them in the introducer tree into team records, then fills in
' their stored-value and score figures. LoadAllLowerMembers fills Rows with the root member first
' and then its descendants level by level. It does this either by scanning the filtered member
' list in memory or by calling a stored procedure. FillPeriodData then copies period totals onto
' matching rows by member ID, and EmptyTeamValues and IncreaseTeamValues add up team sums from
' other records. The select SQL joins member data for the current shop owner, orders by introducer
' then member, and can limit rows to the user's managed shops.
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDB

Namespace Sales
  Public Class CMemberTeamTbl
    Inherits TVIPCardTable
    ''' <summary>
    ''' One member row plus team and period figures held in memory; SyncWithFields moves only the
    ''' member columns, so the Team* and Period* values exist only on the record.
    ''' </summary>
    Public Class CMemberTeamRecord
      Inherits TVIPCardRecord
      Public IntroducerID As Int32 = 0
      Public MemberID As Int32 = 0
      Public CardNo As String = ""
      Public SubCardNo As String = ""
      Public ShopID As Int32 = 0
      Public MemberName As String = ""
      Public MemberGradeID As Int16 = 1
      Public SalesPersonWorkerID As Int32 = 0
      Public StoredValueAmount As Double = 0.0
      Public StoredScoreQty As Double = 0.0
      Public AccTotalScoreQty As Double = 0.0
      Public TeamStoredValueAmount As Double = 0.0
      Public TeamStoredScoreQty As Double = 0.0
      Public TeamAccTotalScoreQty As Double = 0.0
      Public PeriodStoredValueAmount As Double = 0.0
      Public PeriodStoredScoreQty As Double = 0.0
      Public TeamPdStoredValueAmount As Double = 0.0
      Public TeamPdStoredScoreQty As Double = 0.0
      ''' <summary>
      ''' Resets only the five team totals and leaves the member's own and period values alone, so
      ''' call it before summing a team again.
      ''' </summary>
      Public Sub EmptyTeamValues()
        TeamStoredValueAmount = 0.0
        TeamStoredScoreQty = 0.0
        TeamAccTotalScoreQty = 0.0
        TeamPdStoredValueAmount = 0.0
        TeamPdStoredScoreQty = 0.0
      End Sub
      ''' <summary>
      ''' Adds the other record's own and period figures, not its team figures, to this record's
      ''' team totals. Example: starting from zero, adding members with StoredValueAmount 50.0 and
      ''' 30.0 gives TeamStoredValueAmount 80.0; adding the same record twice counts it twice.
      ''' </summary>
      Public Sub IncreaseTeamValues(ByVal oMemberTeamRecord As CMemberTeamRecord)
        With oMemberTeamRecord
          TeamStoredValueAmount = TeamStoredValueAmount + .StoredValueAmount
          TeamStoredScoreQty = TeamStoredScoreQty + .StoredScoreQty
          TeamAccTotalScoreQty = TeamAccTotalScoreQty + .AccTotalScoreQty
          TeamPdStoredValueAmount = TeamPdStoredValueAmount + .PeriodStoredValueAmount
          TeamPdStoredScoreQty = TeamPdStoredScoreQty + .PeriodStoredScoreQty
        End With
      End Sub

      ''' <summary>
      ''' Overwrites, rather than adds to, the period values with one period-data record's
      ''' stored-value and score quantities.
      ''' </summary>
      Public Sub CopyMemberPeriodData(ByVal oMemberPeriodDataRecord As CMemberPeriodDataTbl.CMemberPeriodDataRecord)
        With oMemberPeriodDataRecord
          PeriodStoredValueAmount = .StoredValueAmount
          PeriodStoredScoreQty = .StoredScoreQty
        End With
      End Sub
      ''' <summary>
      ''' The member ID, implicitly converted to text, is the record key; FillPeriodData looks up
      ''' period rows by the same member ID.
      ''' </summary>
      Public Overrides Function UniqueKey() As String
        Return MemberID
      End Function

      Public Sub New(ByVal oTable As TTableBase)
        MyBase.New(oTable)
      End Sub
      Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        MyBase.SyncWithFields(bRecordToField)
        With Me.Table.Fields
          If bRecordToField Then
            .Item("MemberID").Value = MemberID
            .Item("CardNo").Value = CardNo
            .Item("ShopID").Value = ShopID
            .Item("DeleteFlag").Value = DeleteFlag
            .Item("MemberName").Value = MemberName
            .Item("SubCardNo").Value = SubCardNo
            .Item("MemberGradeID").Value = MemberGradeID
            .Item("SalesPersonWorkerID").Value = SalesPersonWorkerID
            .Item("StoredValueAmount").Value = StoredValueAmount
            .Item("StoredScoreQty").Value = StoredScoreQty
            .Item("AccTotalScoreQty").Value = AccTotalScoreQty
          Else
            IntroducerID = .Item("IntroducerID").Value
            MemberID = .Item("MemberID").Value
            CardNo = .Item("CardNo").Value
            SubCardNo = .Item("SubCardNo").Value
            ShopID = .Item("ShopID").Value
            DeleteFlag = .Item("DeleteFlag").Value
            MemberName = .Item("MemberName").Value
            MemberGradeID = .Item("MemberGradeID").Value
            SalesPersonWorkerID = .Item("SalesPersonWorkerID").Value
            StoredValueAmount = .Item("StoredValueAmount").Value
            StoredScoreQty = .Item("StoredScoreQty").Value
            AccTotalScoreQty = .Item("AccTotalScoreQty").Value
          End If
        End With
      End Sub

    End Class
    ''' <summary>
    ''' Defines the member columns and the calculated team and period columns, then styles every
    ''' column by its display text.
    ''' </summary>
    Private Sub pCreateFields(ByVal bCreateChildTable As Boolean, ByVal bFillComboBoxItems As Boolean)
      Dim oFld As TField
      Dim nFld As Integer

      With Me
        .TableText = "会员列表"
        With Me.Fields
          oFld = .AddNumericField("IntroducerID", "推荐人编号", MyNumericDataType.NDT_Int32)
          oFld.ShowInGrid = False

          oFld = .AddNumericField("MemberID", "MemberID", MyNumericDataType.NDT_Int32)
          oFld.ShowInGrid = False

          oFld = .AddTextField("CardNo", "会员卡号", 35)

          oFld = .AddTextField("SubCardNo", "副卡号", 20)

          oFld = .AddTextField("MemberName", "会员姓名", 20)

          oFld = .AddNumericField("MemberGradeID", "会员等级")

          oFld = .AddNumericField("ShopID", "店面", MyNumericDataType.NDT_Int32)

          oFld = .AddNumericField("SalesPersonWorkerID", "开卡员工", MyNumericDataType.NDT_Int32)

          oFld = .AddNumericField("StoredValueAmount", "可用储值", MyNumericDataType.NDT_Double)
          ' The three member balances are calculated and stored, while the team and period columns
          ' below are unusable calculated fields filled only on the record.
          oFld.FieldCategory = lbeFieldCategory.CalcAndStored

          oFld = .AddNumericField("StoredScoreQty", "可用积分", MyNumericDataType.NDT_Int32)
          oFld.FieldCategory = lbeFieldCategory.CalcAndStored

          oFld = .AddNumericField("AccTotalScoreQty", "累计积分", MyNumericDataType.NDT_Int32)
          oFld.FieldCategory = lbeFieldCategory.CalcAndStored

          oFld = .AddUnUsableField("TeamStoredValueAmount", "团队=可用储值", MyDataCategory.MDC_Calc)

          oFld = .AddUnUsableField("TeamStoredScoreQty", "团队=可用积分", MyDataCategory.MDC_Calc)

          oFld = .AddUnUsableField("TeamAccTotalScoreQty", "团队=累计积分", MyDataCategory.MDC_Calc)

          oFld = .AddUnUsableField("PeriodStoredValueAmount", "区间储值", MyDataCategory.MDC_Calc)

          oFld = .AddUnUsableField("PeriodStoredScoreQty", "区间积分", MyDataCategory.MDC_Calc)

          oFld = .AddUnUsableField("TeamPdStoredValueAmount", "团队=区间储值", MyDataCategory.MDC_Calc)

          oFld = .AddUnUsableField("TeamPdStoredScoreQty", "团队=区间积分", MyDataCategory.MDC_Calc)

          ' A field whose text contains 储值 gets format 0.0, and one containing 积分 gets format 0;
          ' both become visible in the grid, and 储值 is tested first. For example, 12.46 in 团队=区间储值
          ' shows as 12.5, and 推荐人编号 matches neither and stays hidden.
          For nFld = 0 To .UBound
            oFld = .Item(nFld)
            If InStr(oFld.Text, "储值", CompareMethod.Text) > 0 Then
              oFld.TextFormat = "0.0"
              oFld.Hidden = False
              oFld.ShowInGrid = True
            ElseIf InStr(oFld.Text, "积分", CompareMethod.Text) > 0 Then
              oFld.TextFormat = "0"
              oFld.Hidden = False
              oFld.ShowInGrid = True
            End If
          Next
        End With
        .TableAlias = "a"
      End With

    End Sub
    ''' <summary>
    ''' Binds to Sales_Member and builds the field list at once, so the fields exist before any SQL
    ''' is generated.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
      MyBase.New(oApp, "Sales_Member")
      pCreateFields(True, False)
    End Sub
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
      Dim sWhere As String

      sWhere = Me.FdPrefix & "MemberID>0"
      With CType(App, TVIPCardApplicationLib)
        If .CoreParameter.ConsumeParams.禁止各店之间会员共享 = lbeYesNo.是 Then
          Dim sShopWhere As String = ""
          ' When members are not shared between shops, registry users and shop owners see every
          ' shop. Other users are limited to the shops they manage, and with no managed shops the
          ' condition 1=0 returns no rows.
          If App.CurrentUser.IsRegistryUser OrElse App.CurrentUser.IsShopOwner Then
            sShopWhere = ""
          Else
            sShopWhere = App.CurrentUser.GetManagedShopWhereList
            If Len(sShopWhere) > 0 Then
              sShopWhere = Me.FdPrefix & "ShopID in (" & sShopWhere & ")"
            Else
              sShopWhere = "1=0"
            End If
            sWhere = Me.MergeWhere_And(sWhere, sShopWhere)
          End If
        End If
      End With
      sWhere = Me.MergeWhere_And(sWhere, UserFilterWhere)
      Return Me.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sWhere)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

    End Function

    ''' <summary>
    ''' Makes every loaded row a CMemberTeamRecord, which FillPeriodData and LoadAllLowerMembers
    ''' assign rows to.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
      Return New CMemberTeamRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
      Return New CMemberTbl(Me.App, True, False)
    End Function

    ''' <summary>
    ''' Joins each member to its Sales_MemberData row for the same register, member and current shop
    ''' owner, so members without such a row are left out. The alias a is reset here because the
    ''' where and order segments use it.
    ''' </summary>
    Public Overrides Function OnGetConnectSegment() As String
      Me.TableAlias = "a"
      Return TableName & " a inner join Sales_MemberData b " & _
        " on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID and b.ShopOwnerUserID=" & App.ShopOwnerUserID
    End Function
    ''' <summary>
    ''' The parameters are ignored; rows always come back sorted by introducer, then by member ID.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
      Return "a.IntroducerID,a.MemberID"
    End Function

    ''' <summary>
    ''' Loads period data for the date range with a key list and copies it onto each row whose
    ''' MemberID has a period row. Rows without a match keep their current period values (zero when
    ''' freshly loaded), and nothing changes when the period table is empty.
    ''' </summary>
    Public Sub FillPeriodData(ByVal dStartDate As DateTime, ByVal dEndDate As DateTime)
      Dim oMemberPeriodDataTbl As CMemberPeriodDataTbl
      Dim oMemberPeriodDataRecord As CMemberPeriodDataTbl.CMemberPeriodDataRecord
      Dim oMemberTeamRecord As CMemberTeamRecord
      Dim nRec As Integer

      oMemberPeriodDataTbl = New CMemberPeriodDataTbl(Me.App, dStartDate, dEndDate)
      oMemberPeriodDataTbl.Rows.HasKeyList = True
      oMemberPeriodDataTbl.LoadFromTable()

      If oMemberPeriodDataTbl.Rows.Count > 0 Then
        For nRec = 0 To Me.Rows.UBound
          oMemberTeamRecord = Me.Rows.Item(nRec)
          If oMemberPeriodDataTbl.Rows.ContainsKey(oMemberTeamRecord.MemberID) Then
            oMemberPeriodDataRecord = oMemberPeriodDataTbl.Rows.ItemByKey(oMemberTeamRecord.MemberID)
            oMemberTeamRecord.CopyMemberPeriodData(oMemberPeriodDataRecord)
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Replaces Rows with member nMemberID and everyone below them. On SQL Server this works in
    ''' memory on the filtered select-all result, so any existing UserFilterWhere also applies.
    ''' Other providers load the root row and append whatever lbsGetAllLowerMembers returns for the
    ''' same register, member and level limit.
    ''' </summary>
    Public Sub LoadAllLowerMembers(ByVal nMemberID As Int32, Optional ByVal nMaxLevelLtd As Int32 = 9)
      Me.Rows.Clear()
      Me.Rows.HasKeyList = True
      Dim sSQL As String
      Dim oTb As DataTable
      Dim nIntroducerID As Integer
      Dim oDataRow As DataRow
      Dim oDict As SortedList(Of Integer, DataRow)
      Dim oDict1 As SortedList(Of Integer, DataRow)
      Dim oMemberTeamRecord As CMemberTeamRecord
      Dim nRec As Integer
      Dim nLev As Integer

      If DB.ProviderType = lbeProviderType.SqlServer Then
        sSQL = Me.GetSelectAllSql
        oTb = App.DB.GetDataTable(sSQL)
        oDict = New SortedList(Of Integer, DataRow)
        oDict1 = New SortedList(Of Integer, DataRow)
        For nRec = 0 To oTb.Rows.Count - 1
          oDataRow = oTb.Rows(nRec)
          ' Finds the root row; if it is not in the filtered result, oDict stays empty, the level
          ' loop exits at once and Rows ends up empty.
          If oDataRow("MemberID") = nMemberID Then
            oMemberTeamRecord = Me.NewRecord(lbeRecordState.LoadedFromTable)
            oMemberTeamRecord.GetValuesFromDataRow(oDataRow)
            Me.Rows.AddObject(oMemberTeamRecord)
            oDict.Add(nMemberID, oDataRow)
            Exit For
          End If
        Next
        nIntroducerID = 0
        ' Breadth-first walk: each pass scans every row, adds those introduced by a member of the
        ' previous level, and that new level becomes the lookup set for the next pass. With the
        ' default 9 there are at most 8 passes, so the root plus 8 levels. For example, with root
        ' 100, pass 1 adds 101 and 102, and pass 2 adds members introduced by 101 or 102. The walk
        ' stops early when a pass adds nobody.
        For nLev = 1 To nMaxLevelLtd - 1
          If oDict.Count > 0 Then
            For nRec = 0 To oTb.Rows.Count - 1
              oDataRow = oTb.Rows(nRec)
              nIntroducerID = NZN(oDataRow("IntroducerID"))
              ' The root is skipped so it is never added again as a descendant.
              If oDataRow("MemberID") <> nMemberID AndAlso oDict.ContainsKey(nIntroducerID) Then
                oMemberTeamRecord = Me.NewRecord(lbeRecordState.LoadedFromTable)
                oMemberTeamRecord.GetValuesFromDataRow(oDataRow)
                Me.Rows.AddObject(oMemberTeamRecord)
                oDict1.Add(oMemberTeamRecord.MemberID, oDataRow)
              End If
            Next
            If oDict1.Count > 0 Then
              oDict = Nothing
              oDict = oDict1
              oDict1 = New SortedList(Of Integer, DataRow)
            Else
              Exit For
            End If
          Else
            Exit For
          End If
        Next
      Else
        Me.Rows.Clear()
        ' UserFilterWhere stays set to the root member after this call, so later select-all
        ' queries on this table remain filtered to that member.
        Me.UserFilterWhere = "a.MemberID=" & nMemberID
        Dim str_sql_get_server_total As String = Me.GetSelectAllSql
        oTb = App.DB.GetDataTable(str_sql_get_server_total)
        Me.Rows.LoadFromTable(oTb)

        Dim oParamList As CProcParamList = New CProcParamList
        With oParamList
          .AddParam("RegisterID", Me.RegisterID, MyDataTEnum.MDT_Int32)
          .AddParam("MemberID", nMemberID, MyDataTEnum.MDT_Int32)
          .AddParam("MaxLevelLtd", nMaxLevelLtd, MyDataTEnum.MDT_Int32)
        End With
        oTb = App.DB.ExecProcReturnDTEx("lbsGetAllLowerMembers", oParamList)
        Me.Rows.AppendTable(oTb)
      End If

    End Sub

  End Class
End Namespace
