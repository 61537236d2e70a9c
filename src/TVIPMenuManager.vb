' Fills the menu from function collections and enables each item by the current user's rights,
' then later toggles tool strip items by function key. AddFromFuncs walks the sorted top-level
' functions, adding separators or items, and pAddFromFuncs adds one level of sub-items under each
' item that has sub-functions. Both read the user's function dictionary once per call and pass it
' to CheckRight. UpdateMenuItemState looks only at top-level items and enables a matched item only
' if the user holds the right.
Imports lbDataAccessHelper.lbnMenu
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnUserRight
''' <summary>
''' 牌匾菜单管理器,同时还负责Toolbar与MainMenu的关闭与开启
''' </summary>
Public Class TVIPMenuManager
    Inherits CMenuManager
    ''' <summary>
    ''' Set in the constructor; CurrentUser is read through it whenever menus are built or updated.
    ''' </summary>
    Protected m_App As TCommonApplicationLib
    Public ReadOnly Property App() As TCommonApplicationLib
        Get
            Return Me.m_App
        End Get
    End Property
    Public Overrides Sub AddFromFuncs(ByVal oFuncs As CFuncCollection)
        Dim aFuncs() As CFunc = oFuncs.ToSortedArray
        Dim oUserRecord As HumanResources.CUserTbl.CUserRecord = App.CurrentUser
        Dim oDict As Dictionary(Of Integer, Integer) = oUserRecord.GetFuncDict
        Dim oMenuItem As CMenuItem
        Dim oSubFuncs As CFuncCollection
        ' A Nothing array from ToSortedArray adds nothing.
        If (Not aFuncs Is Nothing) Then
            For I As Integer = 0 To aFuncs.GetUpperBound(0)
                Dim oFunc As CFunc = aFuncs(I)
                If oFunc.Visible Then
                    ' Separators are added without any rights check.
                    If oFunc.FuncType = CFuncTypeList.Seperator Then 'is seperator
                        Me.Items.AddSeperator()
                    Else
                        oMenuItem = Me.Items.AddMenuItem(oFunc.FuncID, oFunc.GetButtonText, oFunc.SmallIcon)
                        oMenuItem.Tag = oFunc
                        ' An item the user has no right to is still added but disabled, not
                        ' hidden.
                        oMenuItem.Enabled = CheckRight(oUserRecord, oFunc, oDict)
                        Dim oArgs As New CGetSubFuncsArgs(oFunc.FuncID, True, CFuncTypeList.ToolStripAndShortCutItem)
                        oSubFuncs = oFunc.GetSubFuncs(oArgs)
                        ' Sub-items are added only one level deep; pAddFromFuncs does not look for
                        ' further sub-functions.
                        If (oSubFuncs.Count > 0) Then
                            pAddFromFuncs(oMenuItem, oSubFuncs)
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    Private Sub pAddFromFuncs(ByVal oParentMenuItem As CMenuItem, ByVal oSubFuncs As CFuncCollection)
        Dim aFuncs() As CFunc
        aFuncs = oSubFuncs.ToSortedArray
        ' The user and dictionary are fetched again for each parent item, so rights are current
        ' when the sub-items are added.
        Dim oUserRecord As HumanResources.CUserTbl.CUserRecord = App.CurrentUser
        Dim oDict As Dictionary(Of Integer, Integer) = oUserRecord.GetFuncDict
        Dim oMenuItem As CMenuItem
        If (Not aFuncs Is Nothing) Then
            For I As Integer = 0 To aFuncs.GetUpperBound(0)
                Dim oFunc As CFunc = aFuncs(I)
                If oFunc.Visible Then
                    If oFunc.FuncType = CFuncTypeList.Seperator Then 'is seperator
                        oParentMenuItem.Items.AddSeperator()
                    Else
                        oMenuItem = oParentMenuItem.Items.AddMenuItem(oFunc.FuncID, oFunc.GetButtonText, oFunc.SmallIcon)
                        oMenuItem.Tag = oFunc
                        oMenuItem.Enabled = CheckRight(oUserRecord, oFunc, oDict)
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Overload taking the function object; a public function passes, others are checked by FuncID.
    ''' </summary>
    Public Function CheckRight(ByVal oUserRecord As HumanResources.CUserTbl.CUserRecord, ByVal oFunc As CFunc, ByVal oFuncDict As Dictionary(Of Integer, Integer))
        ' OrElse short-circuits, so a public function passes without the user or dictionary being
        ' consulted.
        Return oFunc.IsPublic OrElse CheckRight(oUserRecord, oFunc.FuncID, oFuncDict)
    End Function
    Public Function CheckRight(ByVal oUserRecord As HumanResources.CUserTbl.CUserRecord, ByVal nFuncID As Integer, ByVal oFuncDict As Dictionary(Of Integer, Integer))
        ' With no current user, every non-public function is refused.
        If oUserRecord Is Nothing Then
            Return False
        End If
        ' Registry users and shop owners pass for every function, whatever their dictionary holds.
        If oUserRecord.IsRegistryUser OrElse
            oUserRecord.IsShopOwner Then
            Return True
        End If
        ' Only the presence of the FuncID key counts; the dictionary values are not read.
        Return oFuncDict.ContainsKey(nFuncID)
    End Function
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        m_App = oApp

    End Sub
    ''' <summary>
    ''' 更新菜单状态
    ''' </summary>
    Public Overrides Sub UpdateMenuItemState(ByVal sFuncKey As String, ByVal bEnabled As Boolean)
        Dim oToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        ' Only top-level items are searched; sub-items are never changed here.
        For I As Integer = 0 To Me.Items.UBound
            Dim oMenuItem As CMenuItemBase = Me.Items(I)
            If TypeOf oMenuItem.AttachedToolStripItem Is System.Windows.Forms.ToolStripMenuItem Then
                oToolStripMenuItem = oMenuItem.AttachedToolStripItem
                If Not oToolStripMenuItem Is Nothing Then 'just 开启关闭按钮
                    Dim oFunc As CFunc = oMenuItem.Tag
                    If Not oFunc Is Nothing Then
                        ' The key is matched as a case-insensitive substring of the function's
                        ' key. The first match ends the loop, so at most one item changes per
                        ' call.
                        If InStr(oFunc.KeyValue, sFuncKey, CompareMethod.Text) > 0 Then
                            ' Disabling always applies; enabling takes effect only for a public
                            ' function or one the user has a right to.
                            If oFunc.IsPublic OrElse m_App.CurrentUser.CheckRight(oFunc.FuncID) Then '有权的情况下才可以开启按钮
                                oToolStripMenuItem.Enabled = bEnabled
                            Else
                                oToolStripMenuItem.Enabled = False
                            End If
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
    End Sub
End Class
