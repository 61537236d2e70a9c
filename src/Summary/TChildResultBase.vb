' Abstract base for summary child results: each holds a stored figure and can open the enquiry
' behind it, and each subclass supplies its name and text. The parent enquiry is kept so
' subclasses can reuse its where segment and reach the application through it.
Namespace Summary
Public MustInherit Class TChildResultBase
    Protected m_ParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
    ''' <summary>
    ''' Protected so subclass constructors can add to it after the base constructor sets the
    ''' starting value.
    ''' </summary>
    Protected m_Result As Double = 0

    MustOverride Function GetChildEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
    MustOverride Function GetText() As String
    MustOverride Function GetName() As String

    Public Sub New(ByVal oParentEnquiry As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate, _
                   ByVal dResult As Double)
        m_ParentEnquiry = oParentEnquiry
        m_Result = dResult
    End Sub 'New

    ReadOnly Property Result() As Double
        Get
            Result = m_Result
        End Get
    End Property 'Result

    ReadOnly Property ParentEnquiry() As lbDataAccessHelper.lbnDataAccess.IEnquiryNavigate
        Get
            ParentEnquiry = m_ParentEnquiry
        End Get
    End Property 'ParentEnquiry

    ReadOnly Property App() As TCommonApplicationLib
        Get
            ' Resolved from the parent's main table on each access; CType throws if that App is
            ' not a TCommonApplicationLib.
            App = CType(m_ParentEnquiry.MainTable.App, TCommonApplicationLib)
        End Get
    End Property 'App
End Class 'TChildResultBase
End Namespace
