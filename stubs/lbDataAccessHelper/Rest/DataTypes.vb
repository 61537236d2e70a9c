' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.

Namespace lbDataAccessHelper.lbnDataAccess

    ' MyFileType and lbeEnquiryFieldGetOption live with the core enums (Core/Enums.vb).

    ''' <summary>Raised by an image editor that needs the bytes of file FileID; the handler fills FileBytes and FileTitle.</summary>
    Public Class CReadImageFileBodyArgs
        Inherits EventArgs
        Public ReadOnly FileID As Long
        Public FileBytes As Byte()
        Public FileTitle As String = ""

        Public Sub New(ByVal nFileID As Long)
            FileID = nFileID
        End Sub
    End Class

    ''' <summary>Raised by an image editor to store new bytes; rtFileID goes in as the old id (0 = new) and comes back as the stored id.</summary>
    Public Class CWriteImageFileBodyArgs
        Inherits EventArgs
        Public rtFileID As Long
        Public ReadOnly FileBytes As Byte()
        Public ReadOnly FileTitle As String

        Public Sub New(ByVal nFileID As Long, ByVal bytes As Byte(), ByVal sFileTitle As String)
            rtFileID = nFileID
            FileBytes = bytes
            FileTitle = sFileTitle
        End Sub
    End Class

End Namespace

Namespace lbDataAccessHelper.lbnDataAccess.PopupList

    ''' <summary>Columns of a stock-style popup pick list.</summary>
    Public Enum lbeStkListColumnIndex
        ObjectKey = 0
        ObjectName = 1
        ShortCut = 2
        Specification = 3
    End Enum

    ''' <summary>Kind of row in the popup list (returned as a Byte by ItemType).</summary>
    Public Enum lbeItemType As Byte
        ListItem = 0
    End Enum

    ''' <summary>One row of the popup pick list.</summary>
    Public Interface IStkListBoxItemObject
        Function GetCellText(ByVal nColumnIndex As lbeStkListColumnIndex) As String
        ReadOnly Property ItemType() As Byte
        ReadOnly Property ObjectKey() As String
        ReadOnly Property ObjectName() As String
        ReadOnly Property ShortCut() As String
        ReadOnly Property Specification() As String
        ReadOnly Property UniqueID() As Integer
        ReadOnly Property RelatedObject() As Object
        ReadOnly Property RelatedRecord() As TRecordBase
    End Interface

End Namespace
