' Declares contracts for tabbed enquiry and chart forms, plus delegates for automatic tasks and
' summary figures. Nearly every form member takes a tab index, so one form can host several
' enquiries, each addressed by its tab. GetCurTabIndex supplies the index to pass. Windows Forms
' is imported for the TabPage return type.
Imports System.Windows.Forms

Public Interface IFormEnquiryReport
    Sub ReadLastSettingValues(ByVal nTabIndex As Integer)
    Sub SaveSettingValues(ByVal nTabIndex As Integer)
    Function ExecEnquiry(ByVal nTabIndex As Integer) As Boolean
    Function ExportToExcel(ByVal nTabIndex As Integer) As Boolean
    Sub ShowPreviewForm(ByVal nTabIndex As Integer)

    Function GetTabPage(ByVal nTabIndex As Integer) As TabPage
    ''' <summary>
    ''' The grid and control getters return Object, so callers must cast the result to the control
    ''' type they expect.
    ''' </summary>
    Function GetNetGrid(ByVal nTabIndex As Integer) As Object
    Function GetCtlDataRange(ByVal nTabIndex As Integer) As Object
    Function GetCtlDataNavigate(ByVal nTabIndex As Integer) As Object
    Function GetCtlPrintButtons(ByVal nTabIndex As Integer) As Object
    Function GetUserFilterWhere(ByVal nTabIndex As Integer) As String

    Function GetCurTabIndex() As Integer
    Sub AfterFillGrid(ByVal nTabIndex As Integer)
    Function GetEnquiry(ByVal nTabIndex As Integer) As lbDataAccessHelper.lbnDataAccess.IEnquiry
End Interface

''' <summary>
''' A reduced counterpart of IFormEnquiryReport for chart tabs. It has no Excel export, preview,
''' grid or navigation, and adds an enquiry button getter instead.
''' </summary>
Public Interface IChartEnquiryReport

    Sub ReadLastSettingValues(ByVal nTabIndex As Integer)
    Sub SaveSettingValues(ByVal nTabIndex As Integer)
    Function ExecEnquiry(ByVal nTabIndex As Integer) As Boolean

    Function GetTabPage(ByVal nTabIndex As Integer) As TabPage
    Function GetCtlDataRange(ByVal nTabIndex As Integer) As Object
    Function GetEnquiryButton(ByVal nTabIndex As Integer) As Object
    Function GetUserFilterWhere(ByVal nTabIndex As Integer) As String

    Function GetCurTabIndex() As Integer
    Function GetEnquiry(ByVal nTabIndex As Integer) As lbDataAccessHelper.lbnDataAccess.IEnquiry

End Interface

''' <summary>
''' Parameterless and Boolean-returning; what the result means is left to each task.
''' </summary>
Public Delegate Function AutoTaskDelegate() As Boolean

Public Delegate Function SummaryGetDelegate() As Double

Public Interface ISummaryItem
    ''' <summary>
    ''' Returns a SummaryGetDelegate, a parameterless Double function, chosen by the key word. A
    ''' caller can look it up once and invoke it later.
    ''' </summary>
    Function GetKeyWordFuncPtr(ByVal sKeyWord As Double) As SummaryGetDelegate

    Function GetShopID() As Integer
    Function GetStartDate() As Date
    Function GetEndDate() As Date

    Function 区间新增会员数量() As Double
    Function 区间销售总金额() As Double
    Function 区间充次总金额() As Double
    Function 区间充值总金额() As Double
    Function 区间售卡总金额() As Double
    Function 区间兑现总金额() As Double
    Function 区间计次消费总次数() As Double

    Function 区间现金收入总数() As Double
    Function 区间储值收入总数() As Double
    Function 区间其它收入总数() As Double
    Function 区间代金券收入总数() As Double
    Function 区间银行卡收入总数() As Double

    Function 区间储值支出总数() As Double
    Function 区间销售总数量() As Double
    Function 区间计次消费总数量() As Double
    Function 区间退货总数量() As Double
    Function 区间总收入() As Double
    Function 现金消费收入() As Double

    Function 现金收入_充值() As Double
    Function 现金收入_充次() As Double
    Function 现金收入_售卡() As Double
End Interface
