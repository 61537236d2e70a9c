' Keeps per-member gift quantities in the Prod_MemberGiftQty table, keyed by member and gift, with
' a running total and a current balance. The table constructor registers the columns, and
' OnNewRecord hands out CMemberGiftQtyRecord objects whose SyncWithFields copies values between
' the record members and those columns. AddConsumedQty loads or creates one row, adjusts its
' counters and submits it. EmptyCurrentQty resets the balance of every row matched by the table's
' select-all filter in a single UPDATE and leaves totals unchanged.
Imports System
Imports System.Data.SqlClient

Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities


Imports VIPCardLibrary.Bases

Namespace Products

    Public Class CMemberGiftQtyTbl
        Inherits TWithShopMainTbl

        Public Sub New(oApp As TCommonApplicationLib, bComboBoxFillItems As Boolean)
            MyBase.New(oApp, "Prod_MemberGiftQty", bComboBoxFillItems)
            '=======================================================================================
            '=======================================================================================
            With Fields
                '----------------------------------
                With .AddNumericField("MemberID", "MemberID", MyNumericDataType.ndIsLong, 0, 0)
                    ' MemberID and GiftID together form the composite key, so each member has at
                    ' most one row per gift.
                    .isPrimaryKey = True
                    .ShowInGrid = False
                End With
                With .AddNumericField("GiftID", "GiftID", MyNumericDataType.ndIsLong, 0, 0)
                    .isPrimaryKey = True
                    .ShowInGrid = False
                End With
                ' Both counters are floats, so fractional quantities are kept.
                .AddNumericField("TotalQty", "总礼品数量", MyNumericDataType.ndIsfloat, 0, 0)
                .AddNumericField("CurrentQty", "当前礼品数量", MyNumericDataType.ndIsfloat, 0, 0)
                '----------------------------------
            End With
            '=======================================================================================
            With GridOpArgs
                ' The grid gets a checkbox column in first position, and the user can tick it.
                .InsertCheckedColumnAtFirst = True
                .EditableCheckedColumn = True
            End With
        End Sub

        ''' <summary>
        ''' The body is empty, so the function returns False, the default for Boolean.
        ''' </summary>
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            ' The base table calls this factory, so records it creates are of the gift-quantity
            ' type.
            Return New CMemberGiftQtyRecord(Me)
        End Function
        Public Overrides Function NewTable() As TTableBase
            ' The copy always fills combo box items, whatever this instance was built with.
            Return New CMemberGiftQtyTbl(App, True)
        End Function

        Public Sub EmptyCurrentQty()
            Dim sSql As String
            ' The filter is the same one the select-all listing uses, so the update touches
            ' exactly the rows that listing selects.
            Dim Where As String = GetWhereSegment_SelectAll()
            ' Only CurrentQty is set to 0; TotalQty keeps its accumulated value.
            sSql = DB.UpdateHead & " " & TableName & " set CurrentQty=0 " & lbDataAccessHelper.lbnDataAccess.TTableBase.ValidatedWhere(Where)
            DB.NonQuery(sSql, CommandType.Text, Nothing)
        End Sub

        Public Class CMemberGiftQtyRecord
            Inherits TWithShopMainRecord
            Public MemberID As Integer = 0
            Public GiftID As Integer = 0
            Public TotalQty As Single = 0
            Public CurrentQty As Single = 0

            ''' <summary>
            ''' The row for this member and gift is loaded if it exists, otherwise it is created
            ''' with both counters at zero. Example: Total 10 and Current 4 with fQty 3 gives Total
            ''' 13 and Current 7; a following fQty of -2 gives Total 13 and Current 5.
            ''' </summary>
            Public Function AddConsumedQty(ByVal nMemberID As Integer, ByVal nGridID As Integer, ByVal fQty As Single) As Boolean
                MemberID = nMemberID
                GiftID = nGridID
                If GetDetail() Then
                    SetModified()
                Else
                    SetAdded()
                    TotalQty = 0
                    CurrentQty = 0
                End If
                ' A negative quantity only lowers the current balance and never reduces the total.
                If fQty >= 0 Then
                    TotalQty += fQty
                End If
                CurrentQty += fQty
                ' The method returns whatever SubmitExtend reports.
                Return SubmitExtend(False)
            End Function

            Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
                MyBase.New(CType(oTable, TWithShopMainTbl))
            End Sub
            ''' <summary>
            ''' Always True here; subclasses may override it.
            ''' </summary>
            Public Overridable Function CanChangeState() As Boolean
                Return True
            End Function
            ''' <summary>
            ''' The base sync runs first, then the four key and counter columns are copied in the
            ''' direction that bRecordToField selects.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                Dim oFields As TFieldList = Table.Fields
                If bRecordToField Then          '从单位对象中的数据传到字段中/显示时，从数据库中读取的数据在字段中，再写到记录中显示
                    '===========================================   
                    oFields("MemberID").Value = MemberID
                    oFields("GiftID").Value = GiftID
                    oFields("TotalQty").Value = TotalQty
                    oFields("CurrentQty").Value = CurrentQty
                    '===========================================
                Else                            '从单位类对象中保存到字段中/读取数据到字段中，再写到记录中显示
                    '===========================================
                    MemberID = oFields("MemberID").Value
                    GiftID = oFields("GiftID").Value
                    TotalQty = oFields("TotalQty").Value
                    CurrentQty = oFields("CurrentQty").Value
                    '===========================================
                End If
            End Sub

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
            End Sub
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
        End Class
    End Class
End Namespace
