' Replacement of the maker's framework assembly lbDataAccessHelper (user rights: functions that drive menus and
' toolbars), written from the library's callers.

''' <summary>
''' 功能类型: the FuncType values of a CFunc, and the type sets passed to CGetSubFuncsArgs. It sits in the global
''' namespace because CtlToolBar uses it without any framework import.
''' </summary>
Public Class CFuncTypeList
    ''' <summary>普通功能: a menu item and a toolbar button.</summary>
    Public Const Normal As Integer = 0
    ''' <summary>分隔线</summary>
    Public Const Seperator As Integer = 1
    ''' <summary>工具栏下拉框: a label plus a combo box filled from ComboBoxFillItems.</summary>
    Public Const ToolStripComboBox As Integer = 2
    ''' <summary>快捷功能: offered on the toolbar and in short-cut menus, not in the main menu.</summary>
    Public Const ShortCut As Integer = 3

    Private ReadOnly m_Types As New List(Of Integer)

    Public Sub New(ByVal ParamArray aTypes() As Integer)
        m_Types.AddRange(aTypes)
    End Sub

    Public Function Contains(ByVal nFuncType As Integer) As Boolean
        Return m_Types.Contains(nFuncType)
    End Function

    ''' <summary>Top level of the main menu: ordinary functions only.</summary>
    Public Shared Function TopMenuItem() As CFuncTypeList
        Return New CFuncTypeList(Normal)
    End Function
    ''' <summary>Lower levels of the main menu: ordinary functions and separators.</summary>
    Public Shared Function NormalMenuItem() As CFuncTypeList
        Return New CFuncTypeList(Normal, Seperator)
    End Function
    ''' <summary>Toolbar and short-cut menus: every type.</summary>
    Public Shared Function ToolStripAndShortCutItem() As CFuncTypeList
        Return New CFuncTypeList(Normal, Seperator, ToolStripComboBox, ShortCut)
    End Function
End Class

Namespace lbDataAccessHelper.lbnUserRight

    ''' <summary>How errors of an executed function are reported.</summary>
    Public Enum lbeExecMethod
        ''' <summary>Errors are passed on to the caller.</summary>
        Normal = 0
        ''' <summary>Errors are shown in a message box.</summary>
        XMsgBox_Error = 1
    End Enum

    ''' <summary>
    ''' 权限管理器: holds every function of the application as a tree under the root Funcs (FuncID 0). The host
    ''' registers the functions with AddFunc and handles ExecuteFunc, which CFunc.Execute raises.
    ''' </summary>
    Public Class CRightManager
        Private ReadOnly m_Funcs As New Dictionary(Of Integer, CFunc)
        Private ReadOnly m_Root As CFunc

        Public Event ExecuteFunc(ByVal sender As Object, ByVal e As CFuncExecArgs)

        Public Sub New()
            m_Root = New CFunc(Me, 0, -1, CFuncTypeList.Normal, "", "")
        End Sub

        ''' <summary>The root function; its sub-functions are the top-level functions.</summary>
        Public ReadOnly Property Funcs() As CFunc
            Get
                Return m_Root
            End Get
        End Property

        ''' <summary>Registers a function under nParentFuncID (0 = top level) and returns it for further settings.</summary>
        Public Function AddFunc(ByVal nFuncID As Integer, ByVal nParentFuncID As Integer, ByVal nFuncType As Integer,
                                ByVal sKeyValue As String, ByVal sButtonText As String) As CFunc
            Dim oFunc As New CFunc(Me, nFuncID, nParentFuncID, nFuncType, sKeyValue, sButtonText)
            oFunc.SortIndex = m_Funcs.Count
            m_Funcs(nFuncID) = oFunc
            Return oFunc
        End Function

        ''' <summary>Direct children of nParentFuncID, in registration order.</summary>
        Friend Function GetChildren(ByVal nParentFuncID As Integer) As List(Of CFunc)
            Dim lst As New List(Of CFunc)
            For Each oFunc As CFunc In m_Funcs.Values
                If oFunc.ParentFuncID = nParentFuncID AndAlso oFunc.FuncID <> nParentFuncID Then lst.Add(oFunc)
            Next
            Return lst
        End Function

        ''' <summary>Raises ExecuteFunc; with XMsgBox_Error an error of the handler is shown instead of thrown.</summary>
        Friend Sub OnExecuteFunc(ByVal sender As Object, ByVal e As CFuncExecArgs)
            If e.ExecMethod = lbeExecMethod.XMsgBox_Error Then
                Try
                    RaiseEvent ExecuteFunc(sender, e)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical, e.Func.GetButtonText)
                End Try
            Else
                RaiseEvent ExecuteFunc(sender, e)
            End If
        End Sub
    End Class

    ''' <summary>一个功能: one menu item or toolbar button.</summary>
    Public Class CFunc
        Private ReadOnly m_UR As CRightManager
        Private m_ButtonText As String

        Public Property FuncID As Integer
        Public Property ParentFuncID As Integer
        ''' <summary>One of the CFuncTypeList constants.</summary>
        Public Property FuncType As Integer
        ''' <summary>String key; toolbar items are named "Btn" &amp; KeyValue.</summary>
        Public Property KeyValue As String
        Public Property SmallIcon As String = ""
        Public Property MiddleIcon As String = ""
        Public Property BigIcon As String = ""
        Public Property Visible As Boolean = True
        ''' <summary>Allowed to every user whatever the rights.</summary>
        Public Property IsPublic As Boolean
        ''' <summary>Position among its siblings (ToSortedArray).</summary>
        Public Property SortIndex As Integer
        ''' <summary>Items of a ToolStripComboBox function.</summary>
        Public Property ComboBoxFillItems As lbnDataAccess.TIntKeyValueList

        Public Sub New(ByVal oUR As CRightManager, ByVal nFuncID As Integer, ByVal nParentFuncID As Integer,
                       ByVal nFuncType As Integer, ByVal sKeyValue As String, ByVal sButtonText As String)
            m_UR = oUR
            FuncID = nFuncID
            ParentFuncID = nParentFuncID
            FuncType = nFuncType
            KeyValue = sKeyValue
            m_ButtonText = sButtonText
        End Sub

        Public Function GetButtonText() As String
            Return m_ButtonText
        End Function

        Public ReadOnly Property HasComboBoxFillItems() As Boolean
            Get
                Return ComboBoxFillItems IsNot Nothing AndAlso ComboBoxFillItems.Count > 0
            End Get
        End Property

        ''' <summary>Direct sub-functions; separators only when bIncludeSeperator.</summary>
        Public Function GetSubFuncs(ByVal bIncludeSeperator As Boolean) As CFuncCollection
            Dim oResult As New CFuncCollection(m_UR)
            For Each oFunc As CFunc In m_UR.GetChildren(FuncID)
                If bIncludeSeperator OrElse oFunc.FuncType <> CFuncTypeList.Seperator Then oResult.Add(oFunc)
            Next
            Return oResult
        End Function

        ''' <summary>
        ''' Sub-functions of e.ParentFuncID of the types in e.FuncTypes that the user may use: all of them for a shop
        ''' owner, otherwise public ones, separators and those whose FuncID is a key of e.RightDict.
        ''' </summary>
        Public Function GetSubFuncs(ByVal e As CGetSubFuncsArgs) As CFuncCollection
            Dim oResult As New CFuncCollection(m_UR)
            For Each oFunc As CFunc In m_UR.GetChildren(e.ParentFuncID)
                If e.FuncTypes IsNot Nothing AndAlso Not e.FuncTypes.Contains(oFunc.FuncType) Then Continue For
                If e.ShopOwner OrElse oFunc.IsPublic OrElse oFunc.FuncType = CFuncTypeList.Seperator OrElse
                   (e.RightDict IsNot Nothing AndAlso e.RightDict.ContainsKey(oFunc.FuncID)) Then
                    oResult.Add(oFunc)
                End If
            Next
            Return oResult
        End Function

        ''' <summary>Runs the function: the right manager raises ExecuteFunc for it.</summary>
        Public Sub Execute(ByVal sender As Object, ByVal e As lbeExecMethod)
            m_UR.OnExecuteFunc(sender, New CFuncExecArgs(Me, e))
        End Sub
    End Class

    Public Class CFuncCollection
        Private ReadOnly m_UR As CRightManager
        Private ReadOnly m_List As New List(Of CFunc)

        ''' <summary>Show captions only, no icons (help lists).</summary>
        Public Property OnlyShowText As Boolean

        Public Sub New(ByVal oUR As CRightManager)
            m_UR = oUR
        End Sub

        Public Sub Add(ByVal oFunc As CFunc)
            m_List.Add(oFunc)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        ''' <summary>The functions by SortIndex then FuncID; an empty array when there are none.</summary>
        Public Function ToSortedArray() As CFunc()
            Return m_List.OrderBy(Function(f) f.SortIndex).ThenBy(Function(f) f.FuncID).ToArray()
        End Function
    End Class

    ''' <summary>Payload of ExecuteFunc events: the function (from an item's Tag) and the combo-box parameters.</summary>
    Public Class CFuncExecArgs
        Inherits EventArgs
        Private ReadOnly m_Func As CFunc
        Private ReadOnly m_ExecMethod As lbeExecMethod

        Public Property ComboBoxSelectedIndex As Integer = -1
        Public Property ParamValue As String = ""
        Public Property ParamID As Integer

        Public Sub New(ByVal oFunc As Object, ByVal e As lbeExecMethod)
            m_Func = CType(oFunc, CFunc)
            m_ExecMethod = e
        End Sub

        Public ReadOnly Property Func() As CFunc
            Get
                Return m_Func
            End Get
        End Property

        Public ReadOnly Property ExecMethod() As lbeExecMethod
            Get
                Return m_ExecMethod
            End Get
        End Property
    End Class

    ''' <summary>Filter for CFunc.GetSubFuncs: parent, function types, shop owner flag and the user's right dictionary.</summary>
    Public Class CGetSubFuncsArgs
        Public ReadOnly ParentFuncID As Integer
        Public ReadOnly ShopOwner As Boolean
        Public ReadOnly FuncTypes As Global.CFuncTypeList
        Public ReadOnly RightDict As Dictionary(Of Integer, Integer)

        Public Sub New(ByVal nParentFuncID As Integer, ByVal bShopOwner As Boolean, ByVal oFuncTypes As Global.CFuncTypeList,
                       Optional ByVal oRightDict As Dictionary(Of Integer, Integer) = Nothing)
            ParentFuncID = nParentFuncID
            ShopOwner = bShopOwner
            FuncTypes = oFuncTypes
            RightDict = oRightDict
        End Sub
    End Class
End Namespace
