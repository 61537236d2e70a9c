' Defines a member-birthday table over the "lbvMemberBirthdayUsed" source, a record class that
' mirrors its columns, and a helper that builds a filter for birthdays falling within an upcoming
' number of days. The record copies values to and from the table's field collection in either
' direction. The filter compares only month and day, using the integer column BirthdayCalc encoded
' as month*100+day, so the birth year never affects a match.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
Public Class CMemberBirthdayTbl
    Inherits TVIPCardTable

#Region "初始化"
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "lbvMemberBirthdayUsed")
        Me.TableText = "会员生日"
        With Fields
            ' MemberID is the key column and is kept out of the grid.
            With .AddNumericField("MemberID", "MemberID", MyNumericDataType.Int)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            With .AddTextField("CardNo", "会员卡号", 35)
                .IsAllowNull = False
            End With
            With .AddNumericField("ShopID", "店铺", MyNumericDataType.Int)

            End With
            With .AddTextField("MemberName", "会员姓名", 20)
                .IsAllowNull = False
            End With
            ' Codes map to display labels in the combo box: 0 normal, 1 locked, 2 reported lost.
            With .AddNumericField("State", "状态", MyNumericDataType.Short)
                .ComboBoxFillItems.Add(0, "正常")
                .ComboBoxFillItems.Add(2, "挂失")
                .ComboBoxFillItems.Add(1, "锁定")
            End With
            With .AddNumericField("MemberGradeID", "会员级别", MyNumericDataType.Short)

            End With
            With .AddTextField("MobilePhoneNo", "手机号码", 15)

            End With
            With .AddNumericField("BirthdayType", "生日类型", MyNumericDataType.Byte)
                .ComboBoxFillItems.Add(0, "公历")
                .ComboBoxFillItems.Add(1, "农历")
            End With
            ' The display format shows month and day only, matching how birthdays are filtered.
            With .AddDateTimeField("Birthday", "生日", False)
                .TextFormat = "MM-dd"
            End With
            ' Hidden from the grid; GenUserFilterWhere compares this column against month*100+day
            ' numbers.
            With .AddNumericField("BirthdayCalc", "BirthdayCalc", MyNumericDataType.Int)
                .ShowInGrid = False
            End With
            With .AddDateTimeField("RegisterDate", "登记日期", False)
                .TextFormat = "yyyy-MM-dd"
            End With
        End With

    End Sub


    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    ''' <summary>
    ''' In-memory record for one row; RegisterDate has a table field but no member here, so
    ''' SyncWithFields leaves it untouched.
    ''' </summary>
    Public Class CMemberFileRecord
        Inherits TVIPCardRecord
        Public MemberID As Integer = 0
        Public CardNo As String = ""
        Public ShopID As Integer = 0
        Public MemberName As String = ""
        Public State As lbeMemberState = lbeMemberState.Enabled
        Public MemberGradeID As Int16 = 1
        Public BirthdayType As Byte = 0
        Public Birthday As Date = ZeroDate()
        Public MobilePhoneNo As String = ""
        Public BirthdayCalc As Integer = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub
        ''' <summary>
        ''' True pushes this record's members into the table fields, False reads the fields back;
        ''' the base class syncs first.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Me.Table.Fields
                If bRecordToField Then
                    .Item("MemberID").Value = Me.MemberID
                    .Item("CardNo").Value = Me.CardNo
                    .Item("ShopID").Value = Me.ShopID
                    .Item("MemberName").Value = Me.MemberName
                    .Item("MemberGradeID").Value = Me.MemberGradeID
                    .Item("State").Value = Me.State
                    .Item("BirthdayType").Value = Me.BirthdayType
                    .Item("Birthday").Value = Me.Birthday
                    .Item("MobilePhoneNo").Value = Me.MobilePhoneNo
                    .Item("BirthdayCalc").Value = Me.BirthdayCalc
                Else
                    Me.MemberID = CInt(.Item("MemberID").Value)
                    Me.CardNo = CStr(.Item("CardNo").Value)
                    Me.ShopID = CInt(.Item("ShopID").Value)
                    Me.MemberName = CStr(.Item("MemberName").Value)
                    Me.MemberGradeID = CShort(.Item("MemberGradeID").Value)
                    Me.State = CByte(.Item("State").Value)
                    Me.BirthdayType = CByte(.Item("BirthdayType").Value)
                    Me.Birthday = CDate(.Item("Birthday").Value)
                    Me.MobilePhoneNo = CStr(.Item("MobilePhoneNo").Value)
                    Me.BirthdayCalc = CInt(.Item("BirthdayCalc").Value)
                End If

            End With

        End Sub
    End Class

    ''' <summary>
    ''' Makes new records of this table come back as CMemberFileRecord.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberFileRecord(Me)
    End Function

#End Region

    ''' <summary>
    ''' Gives a fresh table instance bound to the same application object.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CMemberBirthdayTbl(App)
    End Function

#Region "select all item filter"
    ''' <summary>
    ''' Adds no condition of its own and keeps the base class's select-all filter.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sFilter As String = ""
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sFilter)

    End Function

#End Region
    ''' <summary>
    ''' Window runs from the day after dNowDate through dNowDate plus nDays; when nDays is 0 or less
    ''' the start moves back to dNowDate itself, so nDays 0 gives a single day.
    ''' </summary>
    Public Function GenUserFilterWhere(ByVal dNowDate As Date, ByVal nDays As Integer) As String

        Dim dAhead As Date = DateAdd(DateInterval.Day, 1, dNowDate)
        Dim dAfter As Date = DateAdd(DateInterval.Day, nDays, dNowDate)
        If nDays <= 0 Then
            dAhead = DateAdd(DateInterval.Day, 0, dNowDate)
        End If
        Dim dStartDate As Date = dAhead
        Dim dEndDate As Date = dAfter

        '只比较月日就可以了
        Dim nStartCalc As Integer
        Dim nEndCalc As Integer
        Dim nStartCalc2 As Integer = 0
        Dim nEndCalc2 As Integer = 0
        Dim sText As String = ""
        ' A window that crosses New Year is split in two ranges, because month*100+day numbers
        ' restart at 101 in January.
        If dAfter.Year > dAhead.Year Then
            dAfter = DateSerial(dAhead.Year, 12, 31)
            ' Here dStartDate becomes January 1 of the end year, the start of the second range.
            dStartDate = DateSerial(dEndDate.Year, 1, 1)

            ' Month and day become one number, e.g. March 5 gives 305. Example: dNowDate Dec 20
            ' with nDays 20 gives 1221 to 1231 or 101 to 109.
            nStartCalc = dAhead.Month * 100 + dAhead.Day
            nEndCalc = dAfter.Month * 100 + dAfter.Day
            nStartCalc2 = dStartDate.Month * 100 + dStartDate.Day
            nEndCalc2 = dEndDate.Month * 100 + dEndDate.Day
            sText = "((BirthdayCalc between " & nStartCalc & " and " & nEndCalc & ")"
            sText += " or (BirthdayCalc between " & nStartCalc2 & " and " & nEndCalc2 & "))"

        Else
            nStartCalc = dAhead.Month * 100 + dAhead.Day
            nEndCalc = dAfter.Month * 100 + dAfter.Day
            ' Same-year example: June 10 with nDays 7 gives BirthdayCalc between 611 and 617.
            sText = "(BirthdayCalc between " & nStartCalc & " and " & nEndCalc & ")"
        End If

        ' Returns only the condition text without the WHERE keyword, so the caller can merge it
        ' with other conditions.
        Return sText
    End Function

End Class
End Namespace
