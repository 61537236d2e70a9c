' Applies automatic member grade upgrades. Each rule row whose source grade equals the member's
' current grade is checked against the member's accumulated and available points. A passing rule
' deducts points through a stored-value history entry and moves the member to the target grade,
' both inside one database transaction. The second AutoUpgrade overload loads the rule table once
' and hands it to the first overload, which does the work.
Option Strict Off
Option Explicit On

Namespace Arithmetic
Public Class CMemberUpgradeOp
    Private m_App As TCommonApplicationLib
    Private m_MemberUpgradeTbl As VIPCardLibrary.Sales.CMemberUpgradeTbl = Nothing

    ''' <summary>
    ''' Rows are scanned in table order and the grade is changed in place, so one call can chain
    ''' upgrades: with rows A→B at index 0 and B→C at index 1, a grade-A member ends at C, but with
    ''' the rows reversed it stops at B. Returns False for a missing or FIT member and on a database
    ''' error. A points shortfall returns True with rtMsg set, and any upgrade committed earlier in
    ''' the loop stays.
    ''' </summary>
    Public Function AutoUpgrade(ByVal oMemberUpgradeTbl As Sales.CMemberUpgradeTbl, ByVal oMemberRecord As VIPCardLibrary.Sales.CMemberTbl.CMemberRecord, ByRef rtMsg As String) As Boolean
        If oMemberRecord Is Nothing Then Return False

        If oMemberRecord.IsFIT Then Return False

        With oMemberUpgradeTbl

            Dim oMemberStoredValHistoryTbl As New VIPCardLibrary.Sales.CMemberStoredValHistoryTbl(Me.App, oMemberRecord)
            Dim oMemberUpgradeRecord As VIPCardLibrary.Sales.CMemberUpgradeTbl.CMemberUpgradeTblRecord = Nothing
            Dim oPreMemberUpgradeRecord As VIPCardLibrary.Sales.CMemberUpgradeTbl.CMemberUpgradeTblRecord = Nothing

            Dim rdSrcMin As Integer
            Dim I As Integer
            Dim oStoredValRecord As Sales.CMemberStoredValHistoryTbl.CMemberStoredValHistoryRecord
            Dim max As Integer
            rdSrcMin = .Rows.UBound    '转成最小值
            oMemberRecord.SafeCreateMemberData()
            For max = 0 To .Rows.UBound
                oMemberUpgradeRecord = .Rows(max)
                If oMemberUpgradeRecord.MemberGradeIDBefore = oMemberRecord.MemberGradeID Then
                    If oMemberRecord.MemberDataRecord.AccTotalScoreQty < oMemberUpgradeRecord.StoredScoreQty Then
                        rtMsg = "会员累积积分数量不足，不能够升级！"
                        Return True
                    End If
                    If oMemberRecord.MemberDataRecord.StoredScoreQty < oMemberUpgradeRecord.DeductScoreQty Then
                        rtMsg = "会员可用积分数量不足，不能够升级！"
                        Return True
                    End If

                    oMemberUpgradeTbl.DB.BeginTransaction()
                    If oMemberUpgradeRecord.DeductScoreQty <> 0 Then
                        oStoredValRecord = oMemberStoredValHistoryTbl.NewRecord()
                        ' The points are always written as a negative amount whatever the rule's
                        ' sign, so 200 or -200 both record -200.
                        oStoredValRecord.StoredScoreQty = -System.Math.Abs(oMemberUpgradeRecord.DeductScoreQty)
                        oStoredValRecord.ReasonID = Enums.lbeStoredValReasonID.升级扣积分
                        oStoredValRecord.Note = "升级扣积分"
                        oMemberRecord.MemberDataRecord.IncreaseData.Clear()
                        oMemberRecord.MemberDataRecord.IncreaseData.StoredScoreQty = oStoredValRecord.StoredScoreQty
                        oStoredValRecord.SubmitExtend()

                        oMemberRecord.MemberDataRecord.OnUpdateCoreData(oMemberRecord.MemberDataRecord.IncreaseData)
                    End If

                    oMemberRecord.SetModified()
                    oMemberRecord.MemberGradeID = oMemberUpgradeRecord.MemberGradeIDAfter
                    oMemberRecord.Modify_Date = Now
                    oMemberRecord.SubmitExtendFields("MemberGradeID,Modify_Date")

                    ' Errors are checked once, after both writes, so a failure in either the
                    ' points entry or the grade update rolls back both.
                    If oMemberUpgradeTbl.DB.Errors.Count > 0 Then
                        oMemberUpgradeTbl.DB.RollbackTransaction()
                        rtMsg = oMemberUpgradeTbl.DB.Errors(0).Message
                        Return False
                    Else
                        oMemberUpgradeTbl.DB.CommitTransaction()
                    End If
                End If
            Next
        End With
        Return True
    End Function

    Public Function AutoUpgrade(ByVal oMemberRecord As VIPCardLibrary.Sales.CMemberTbl.CMemberRecord, ByRef rtMsg As String) As Boolean
        ' The rule table is loaded on the first call and reused by every later call on this
        ' instance.
        If Me.m_MemberUpgradeTbl Is Nothing Then
            m_MemberUpgradeTbl = New VIPCardLibrary.Sales.CMemberUpgradeTbl(Me.App)
            m_MemberUpgradeTbl.LoadFromTable()
        End If
        Return AutoUpgrade(Me.m_MemberUpgradeTbl, oMemberRecord, rtMsg)
    End Function

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New()
        m_App = oApp
    End Sub

    Public ReadOnly Property App() As TCommonApplicationLib
        Get
            Return Me.m_App
        End Get
    End Property

End Class

End Namespace
