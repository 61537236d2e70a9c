' Defines the member stored-value history table and a nested record type that mirrors each column
' as a public field. The constructor registers the columns with the base table. The record's
' SyncWithFields copies values between its fields and the table's field list in either direction,
' and new records get an ID, a timestamp and the operating shop. Rows sort newest ID first.
' Deleting a record sets a flag on the row and then passes the record's member ID and amounts to
' CMemberDataTbl.Undo_UpdateMemberData.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
Public Class CMemberStoredValHistoryTblEx : Inherits TVIPCardTable
  Public Sub New(ByVal oApp As TCommonApplicationLib)
    MyBase.New(oApp, "Sales_MemberStoredValHistory")
    With Fields
      Dim [oF] As TField

      ' StoredID and OrderID are both marked as primary key, so together they form the key, and
      ' both are hidden from the grid.
      [oF] = .AddNumericField("StoredID", "StoredID", MyNumericDataType.Int32)
      [oF].IsPrimaryKey = True : [oF].ShowInGrid = False
      [oF] = .AddNumericField("OrderID", "订单ID", MyNumericDataType.Int64)
      [oF].IsPrimaryKey = True : [oF].ShowInGrid = False
      ' MemberID has a minimum of 1 and may not be null.
      [oF] = .AddNumericField("MemberID", "会员卡号", MyNumericDataType.Int32) : [oF].MinLtd.Value = 1 : [oF].ShowInGrid = False : [oF].IsAllowNull = False
      [oF] = .AddNumericField("ShopID", "店面", MyNumericDataType.Int32) : [oF].IsAllowNull = False
      [oF] = .AddDateTimeField("StoredDate", "发生日期", False) : [oF].IsPrimaryKey = False : [oF].TextFormat = "yyyy-MM-dd HH:mm"

      [oF] = .AddNumericField("YearID", "年份", MyNumericDataType.Int32) : [oF].ShowInGrid = False
      [oF] = .AddNumericField("MonthID", "月份", MyNumericDataType.Byte) : [oF].ShowInGrid = False
      [oF] = .AddNumericField("StoredValueAmount", "储值金额")
      [oF] = .AddNumericField("StoredScoreQty", "积分数量")
      [oF] = .AddNumericField("StoredSysScoreQty", "系统积分") : [oF].ShowInGrid = False
      [oF] = .AddNumericField("AccTotalAmount", "AccTotalAmount") : [oF].ShowInGrid = False
      [oF] = .AddNumericField("AccTotalScoreQty", "AccTotalScoreQty") : [oF].ShowInGrid = False
      [oF] = .AddNumericField("AccTotalSysScoreQty", "AccTotalSysScoreQty") : [oF].ShowInGrid = False
      [oF] = .AddNumericField("ConsumedCount", "ConsumedCount", MyNumericDataType.Int32) : [oF].ShowInGrid = False
      [oF] = .AddNumericField("ConsumedAmount", "ConsumedAmount") : [oF].ShowInGrid = False
      ' ReasonID is a byte column whose combo box is filled from the application's stored-value
      ' reason items.
      [oF] = .AddNumericField("ReasonID", "原因", MyNumericDataType.Byte) : [oF].ComboBoxFillItems.AddFrom(oApp.ObjectManager.EnumComboItems.StoredValReasonIDItems, True)
      [oF] = .AddTextField("Note", "备注", 50)
      [oF] = .AddUnUsableField("OrderNumber", "订单号")
    End With
  End Sub

  Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean

  End Function

  Protected Overrides Function OnNewRecord() As TRecordBase
    Return New CMemberStoredValHistoryRecordEx(Me)
  End Function
  Public Overrides Function NewTable() As TTableBase
    Return New CMemberStoredValHistoryTblEx(Me.App)
  End Function
  Public Overrides Function OnGetWhereSegment_SelectAll() As String
    Return MyBase.OnGetWhereSegment_SelectAll()
  End Function

  ''' <summary>
  ''' The sort is qualified by the alias when one is given, so alias "h" yields "h.StoredID desc".
  ''' An empty alias yields "StoredID desc", which shows the highest IDs first.
  ''' </summary>
  Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
    If Len(sTableAlias) > 0 Then Return sTableAlias & ".StoredID desc" Else Return "StoredID desc"
  End Function

  Public Class CMemberStoredValHistoryRecordEx : Inherits TVIPCardRecord
    ''' <summary>
    ''' Resets only the eight amount, score and count fields to zero. Keys, dates, shop, reason and
    ''' note are left as they are.
    ''' </summary>
    Public Sub EmptyCalcValues()
      StoredValueAmount = 0
      StoredScoreQty = 0
      StoredSysScoreQty = 0
      AccTotalAmount = 0
      AccTotalScoreQty = 0
      AccTotalSysScoreQty = 0
      ConsumedCount = 0
      ConsumedAmount = 0
    End Sub
    Public StoredID As Integer = 0
    Public MemberID As Integer = 0
    Public OrderID As Int64 = 0
    Public ShopID As Integer = 0
    ''' <summary>
    ''' This default is replaced with the current time when GenerateValuesForNewRecord runs.
    ''' </summary>
    Public StoredDate As Date = CFormat.CurrentDate
    Public YearID As Integer = 0
    Public MonthID As Byte = 0
    Public StoredValueAmount As Single = 0
    Public StoredScoreQty As Single = 0
    Public StoredSysScoreQty As Single = 0
    Public AccTotalAmount As Single = 0
    Public AccTotalScoreQty As Single = 0
    Public AccTotalSysScoreQty As Single = 0
    Public ConsumedCount As Integer = 0
    Public ConsumedAmount As Single = 0
    Public ReasonID As lbeStoredValReasonID = lbeStoredValReasonID.Unknown
    Public Note As String = ""

    Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
      MyBase.New(oTable)
    End Sub
    ''' <summary>
    ''' The base sync runs first. True pushes this record's fields into the table's field list, and
    ''' false reads them back. Each key must match a column name added in the table constructor.
    ''' OrderNumber is not synced in either direction.
    ''' </summary>
    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
      MyBase.SyncWithFields(bRecordToField)
      Dim oFs As TFieldList = Table.Fields
      If bRecordToField Then
        oFs("StoredID").Value = StoredID
        oFs("MemberID").Value = MemberID
        oFs("OrderID").Value = OrderID
        oFs("ShopID").Value = ShopID
        oFs("StoredDate").Value = StoredDate
        oFs("YearID").Value = YearID
        oFs("MonthID").Value = MonthID

        oFs("StoredValueAmount").Value = StoredValueAmount
        oFs("StoredScoreQty").Value = StoredScoreQty
        oFs("StoredSysScoreQty").Value = StoredSysScoreQty
        oFs("AccTotalAmount").Value = AccTotalAmount
        oFs("AccTotalScoreQty").Value = AccTotalScoreQty
        oFs("AccTotalSysScoreQty").Value = AccTotalSysScoreQty
        oFs("ConsumedCount").Value = ConsumedCount
        oFs("ConsumedAmount").Value = ConsumedAmount
        oFs("ReasonID").Value = ReasonID
        oFs("Note").Value = Note
      Else
        ' Reading relies on Visual Basic implicit conversion from each field's Value to the
        ' member's type, including the ReasonID enum.
        StoredID = oFs("StoredID").Value
        MemberID = oFs("MemberID").Value
        OrderID = oFs("OrderID").Value
        ShopID = oFs("ShopID").Value
        StoredDate = oFs("StoredDate").Value
        YearID = oFs("YearID").Value
        MonthID = oFs("MonthID").Value

        StoredValueAmount = oFs("StoredValueAmount").Value
        StoredScoreQty = oFs("StoredScoreQty").Value
        StoredSysScoreQty = oFs("StoredSysScoreQty").Value
        AccTotalAmount = oFs("AccTotalAmount").Value
        AccTotalScoreQty = oFs("AccTotalScoreQty").Value
        AccTotalSysScoreQty = oFs("AccTotalSysScoreQty").Value
        ConsumedCount = oFs("ConsumedCount").Value
        ConsumedAmount = oFs("ConsumedAmount").Value
        ReasonID = oFs("ReasonID").Value
        Note = oFs("Note").Value
      End If
    End Sub

    ''' <summary>
    ''' StoredID is assigned only when it is below 1, so an ID set beforehand is kept. For example,
    ''' 0 takes the value returned by Table.GetMaxIDExtend for StoredID. StoredDate, Insert_Date and
    ''' Modify_Date all receive the same Now value.
    ''' </summary>
    Public Overrides Sub GenerateValuesForNewRecord()
      MyBase.GenerateValuesForNewRecord()
      If StoredID < 1 Then StoredID = Table.GetMaxIDExtend("StoredID")
      StoredDate = Microsoft.VisualBasic.Now
      ShopID = App.OpShopID
      Insert_Date = StoredDate
      Modify_Date = StoredDate
    End Sub

    Public Overrides Function PutToRecycle() As Boolean
      ' Pushes this record into the table's fields before CanDelete runs and before the where
      ' segment is built from them.
      SetValuesToFields()
      If CanDelete() Then
        With Table
          Dim sSql As String, sNow As String = DB.AddC(Microsoft.VisualBasic.Now)
          ' Rather than deleting the row, this sets DeleteFlag to 1 and Modify_Date to the current
          ' time, formatted through DB.AddC. The row is chosen by the table's where segment.
          sSql = .DB.UpdateHead() & " " & .TableName & " set DeleteFlag=1,Modify_Date=" & sNow & .ValidatedWhere(.GetWhereSegment)
          .DB.ExecSql(sSql)

          ' Runs after the update whether or not the update raised errors, passing the record's
          ' member ID, amounts, scores and consumption figures.
          CMemberDataTbl.Undo_UpdateMemberData(Me.App, Me.MemberID, Me.StoredValueAmount, Me.StoredScoreQty, Me.AccTotalAmount, Me.AccTotalScoreQty, Me.ConsumedCount, Me.ConsumedAmount)

          ' Returns true only when the database error collection is empty after both calls.
          PutToRecycle = .DB.Errors.Count < 1
        End With
      Else
        ' When CanDelete refuses, no SQL runs and member data is left unchanged.
        Return False
      End If
    End Function
  End Class
End Class
End Namespace
