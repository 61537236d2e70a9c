' Presents a product category record as a node of a drag tree. The node's ID, ParentID and Text
' read and write the record's CategoryID, ParentID and CategoryName, while Tag, Categ and ImgIndex
' return fixed values and ignore writes. The constructor stores the record both as Owner and as
' m_Record, and GetNewID only computes an ID while Owner is set. SaveTo, ChangeParent and Delete
' push changes through the record.
Namespace Products
Public Class CProdCategDgTreeNode
    Inherits lbDataAccessHelper.lbnDragTree.DragTreeNodeBase

    Private m_Hidden As Boolean
    Private m_Record As CProductCategoryTbl.CProductCategoryRecord
    Public ReadOnly Property Record() As CProductCategoryTbl.CProductCategoryRecord
        Get
            Return m_Record
        End Get
    End Property
    Public Overrides Property Hidden() As Boolean
        Get
            Return m_Hidden
        End Get
        Set(ByVal Value As Boolean)
            m_Hidden = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter narrows with CInt, so a value outside the Integer range throws an
    ''' OverflowException.
    ''' </summary>
    Public Overrides Property ID() As Long
        Get
            Return m_Record.CategoryID
        End Get
        Set(ByVal Value As Long)
            m_Record.CategoryID = CInt(Value)
        End Set
    End Property

    Public Overrides Property ImgIndex() As Integer
        Get
            Return -1
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Overrides Property Categ() As Integer
        Get
            Return 0
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Overrides Property Tag() As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return m_Record.CategoryName
        End Get
        Set(ByVal Value As String)
            m_Record.CategoryName = Value
        End Set
    End Property

    Public Overrides Property ParentID() As Long
        Get
            Return m_Record.ParentID
        End Get
        Set(ByVal Value As Long)
            m_Record.ParentID = CInt(Value)
        End Set
    End Property
    ''' <summary>
    ''' The new ID is one above the table's largest CategoryID, so a maximum of 12 gives 13. Without
    ''' an Owner nothing is assigned and the default 0 comes back.
    ''' </summary>
    Public Overrides Function GetNewID() As Long
        If Owner IsNot Nothing Then

            GetNewID = m_Record.Table.GetMaxID("CategoryID") + 1

        Else

        End If

    End Function
    Public Overrides Property SelectedImgIndex() As Integer
        Get
            ' A node with ID 0 shows image 0, and every other node shows image 1.
            If ID = 0 Then
                Return 0
            Else
                Return 1
            End If

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Overrides Sub SaveTo()
        m_Record.SubmitExtend(True)
        m_Record.SetModified()
    End Sub
    Public Overrides Function ChangeParent(ByVal nNewParentID As Long) As Boolean
        m_Record.ParentID = CInt(nNewParentID)
        ' The new parent is copied into the record's fields before submitting. This call returns
        ' True whatever the submit does.
        m_Record.SetValuesToFields()
        m_Record.SubmitExtend(True)

        Return True
    End Function
    Public Overrides Function Delete() As Boolean
        Return m_Record.Delete()
    End Function
    Public Overrides Function Create(ByVal nParentID As Long) As lbDataAccessHelper.lbnDragTree.DragTreeNodeBase
        Dim oNewRec As CProductCategoryTbl.CProductCategoryRecord
        oNewRec = m_Record.Table.NewRecord()
        Dim oNewNode As New CProdCategDgTreeNode(oNewRec)
        ' The ID is set before the text, so the default name ends in the new number.
        oNewNode.ID = GetNewID()
        oNewNode.ParentID = nParentID

        oNewNode.Text = "商品" & oNewNode.ID
        oNewNode.ImgIndex = 1

        Return oNewNode
    End Function


    Public Sub New(ByVal oRecord As CProductCategoryTbl.CProductCategoryRecord)
        ' Owner is set here, and GetNewID depends on it being set.
        Owner = oRecord
        m_Record = oRecord

    End Sub
End Class
End Namespace
