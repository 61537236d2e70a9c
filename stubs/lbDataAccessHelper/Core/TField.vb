' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' Fields: the schema of a table and its one shared row buffer.
Imports System.Globalization

Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>What every field offers to grids and enquiries.</summary>
    Public MustInherit Class TFieldBase
        Protected m_Name As String
        Protected m_Value As Object
        Public Text As String
        Public IsPrimaryKey As Boolean = False
        Public ShowInGrid As Boolean = True
        ''' <summary>The user's saved grid visibility.</summary>
        Public UserShowInGrid As Boolean = True

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property
        ''' <summary>Current value of the buffer; never DBNull or Nothing (except binary bodies).</summary>
        Public Property Value() As Object
            Get
                Return m_Value
            End Get
            Set(ByVal v As Object)
                m_Value = NormalizeValue(v)
            End Set
        End Property
        ''' <summary>Brings a value into the field's type; NULL becomes the type default.</summary>
        Protected MustOverride Function NormalizeValue(ByVal v As Object) As Object
    End Class

    ''' <summary>Lower limit of a value: a record holding a table field below it is not saved.</summary>
    Public Class TFieldLimit
        Public Value As Object = Nothing
    End Class

    ''' <summary>A form control bound to a field.</summary>
    Public Class TBindedControl
        Public ReadOnly FormControl As Object
        Public Sub New(ByVal oControl As Object)
            FormControl = oControl
        End Sub
    End Class

    Public Class TField
        Inherits TFieldBase

        ''' <summary>How the field came to be: it decides select and save.</summary>
        Protected Friend Enum lbeFieldKind
            Stored      'a column of the table (Add*Field)
            Formula     'a select expression, never saved
            UnUsable    'in memory only, neither selected nor saved
            Loose       'made by New TField / InsertAfter: selected by category, never saved
        End Enum

        Private m_Table As TTableBase
        Private m_DataCategory As MyDataCategory
        Protected Friend m_Kind As lbeFieldKind = lbeFieldKind.Loose
        Protected Friend m_Expr As String = ""
        Public NumericType As MyNumericDataType = MyNumericDataType.Integer
        Private m_FieldCategory As lbeFieldCategory = lbeFieldCategory.IsInTable
        Public DataLength As Integer = 0
        ''' <summary>Editors refuse an empty value when False.</summary>
        Public IsAllowNull As Boolean = True
        ''' <summary>Hidden from editors and forms.</summary>
        Public Hidden As Boolean = False
        ''' <summary>Display format, e.g. "0.00" or "yyyy-MM-dd HH:mm".</summary>
        Public TextFormat As String = ""
        Public EditorType As lbeEditorType = lbeEditorType.TextBox
        Public IsSearchField As Boolean = False
        Public Tag As Object = Nothing
        Public ReadOnly MinLtd As New TFieldLimit
        Private ReadOnly m_ComboBoxFillItems As New TIntKeyValueList
        Private ReadOnly m_EditingFillItems As New TIntKeyValueList
        Private m_BindedControl As TBindedControl = Nothing

        Public Sub New(ByVal oTable As TTableBase, ByVal sName As String, ByVal sText As String, ByVal eCategory As MyDataCategory)
            m_Table = oTable
            m_Name = sName
            Text = sText
            m_DataCategory = eCategory
            m_Value = NormalizeValue(Nothing)
        End Sub

        Public ReadOnly Property Table() As TTableBase
            Get
                Return m_Table
            End Get
        End Property
        ''' <summary>Stored, joined (alias b..f) or merged: decides select and save.</summary>
        Public Property FieldCategory() As lbeFieldCategory
            Get
                Return m_FieldCategory
            End Get
            Set(ByVal e As lbeFieldCategory)
                m_FieldCategory = e
                If m_Table IsNot Nothing Then m_Table.OnFieldsChanged()
            End Set
        End Property
        Public ReadOnly Property MyDataCategory() As MyDataCategory
            Get
                Return m_DataCategory
            End Get
        End Property
        ''' <summary>Value to text list, for display and combos.</summary>
        Public ReadOnly Property ComboBoxFillItems() As TIntKeyValueList
            Get
                Return m_ComboBoxFillItems
            End Get
        End Property
        ''' <summary>The list offered while editing.</summary>
        Public ReadOnly Property EditingFillItems() As TIntKeyValueList
            Get
                Return m_EditingFillItems
            End Get
        End Property

        Friend Function IsNumeric() As Boolean
            Select Case m_DataCategory
                Case MyDataCategory.NumericData, MyDataCategory.Lng1Data, MyDataCategory.Lng2Data
                    Return True
            End Select
            Return False
        End Function
        Friend Function IsImage() As Boolean
            Return m_DataCategory = MyDataCategory.Image32K OrElse m_DataCategory = MyDataCategory.ImageUnLimited
        End Function
        Friend Function IsBinary() As Boolean
            Select Case m_DataCategory
                Case MyDataCategory.Lng8Data, MyDataCategory.Image32K, MyDataCategory.ImageUnLimited
                    Return True
            End Select
            Return False
        End Function

        Protected Overrides Function NormalizeValue(ByVal v As Object) As Object
            ' An image column holds an Image: stored bytes are read back as one.
            If IsImage() AndAlso TypeOf v Is Byte() AndAlso CType(v, Byte()).Length > 0 Then Return Drawing.Image.FromStream(New IO.MemoryStream(CType(v, Byte())))
            If IsBinary() Then Return If(TypeOf v Is DBNull, Nothing, v)
            If IsNumeric() Then Return ToNumber(v)
            If m_DataCategory = MyDataCategory.DateTimeData Then Return ToDate(v)
            If m_DataCategory = MyDataCategory.MDC_Calc Then Return If(v Is Nothing OrElse TypeOf v Is DBNull, 0D, v)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            ' Unspecified (loose joined fields) keeps the value as read; text categories hold strings.
            If m_DataCategory = MyDataCategory.UnspeifiedData Then Return v
            Return CStr(v)
        End Function
        ''' <summary>The zero date that stands for NULL.</summary>
        Public Shared ReadOnly ZeroDate As Date = #1/1/1910#
        Friend Shared Function ToNumber(ByVal v As Object) As Decimal
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return 0D
            If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
            If TypeOf v Is String Then
                Dim d As Decimal
                If Decimal.TryParse(CStr(v), NumberStyles.Any, CultureInfo.InvariantCulture, d) Then Return d
                Return CDec(Val(v))
            End If
            If TypeOf v Is Double OrElse TypeOf v Is Single Then
                Dim f As Double = CDbl(v)
                If Double.IsNaN(f) OrElse Double.IsInfinity(f) Then Return 0D
            End If
            Return Convert.ToDecimal(v, CultureInfo.InvariantCulture)
        End Function
        Friend Shared Function ToDate(ByVal v As Object) As Date
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ZeroDate
            If TypeOf v Is Date Then Return CDate(v)
            Dim s As String = Trim(CStr(v)), d As Date
            If Len(s) < 1 Then Return ZeroDate
            If Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            If Date.TryParse(s, d) Then Return d
            Return ZeroDate
        End Function

        ''' <summary>A stored column of this table: saved by insert and update.</summary>
        Public Function IsTableField() As Boolean
            Return m_Kind = lbeFieldKind.Stored AndAlso
                (FieldCategory = lbeFieldCategory.IsInTable OrElse FieldCategory = lbeFieldCategory.NotVisible)
        End Function
        ''' <summary>Select-list item: alias.Name, the formula, or "" for an in-memory field.</summary>
        Public Function GetSelectRef(ByVal sTableAlias As String) As String
            Select Case m_Kind
                Case lbeFieldKind.Formula
                    Return m_Expr
                Case lbeFieldKind.UnUsable
                    Return ""
            End Select
            Return GetFieldNameRef(sTableAlias)
        End Function
        ''' <summary>Column reference for a where clause ("a.BirthdayDays"), or the bare formula.</summary>
        Public Function GetFieldNameRef(ByVal sTableAlias As String) As String
            If m_Kind = lbeFieldKind.Formula Then
                Dim nPos As Integer = InStrRev(m_Expr, " as ", -1, CompareMethod.Text)
                Return If(nPos > 0, Trim(Left(m_Expr, nPos - 1)), m_Expr)
            End If
            Return If(Len(sTableAlias) > 0, sTableAlias & "." & m_Name, m_Name)
        End Function
        ''' <summary>The value as an SQL literal in the field's type.</summary>
        Public Function AddCValue() As String
            Return m_Table.DB.AddC(m_Value)
        End Function
        ''' <summary>The value as shown: the combo text, or the value in TextFormat.</summary>
        Public Function GetFormatedText() As String
            If m_ComboBoxFillItems.Count() > 0 AndAlso IsNumeric() Then
                Return m_ComboBoxFillItems.GetValue(CInt(m_Value))
            End If
            If IsBinary() Then Return ""
            If Len(TextFormat) > 0 AndAlso Not TypeOf m_Value Is String Then Return Format(m_Value, TextFormat)
            Return CStr(m_Value)
        End Function

        ''' <summary>Binds a form control to the field.</summary>
        Public Sub AttachControl(ByVal oControl As Object)
            m_BindedControl = If(oControl Is Nothing, Nothing, New TBindedControl(oControl))
        End Sub
        Public Function HasBindedControl() As Boolean
            Return m_BindedControl IsNot Nothing
        End Function
        Public ReadOnly Property BindedControl() As TBindedControl
            Get
                Return m_BindedControl
            End Get
        End Property
    End Class

    ''' <summary>A numeric field that holds a Sys_File FileID.</summary>
    Public Class TFileIDField
        Inherits TField
        Public ReadOnly FileType As MyFileType
        Public Sub New(ByVal oTable As TTableBase, ByVal sName As String, ByVal sText As String, ByVal eFileType As MyFileType)
            MyBase.New(oTable, sName, sText, If(eFileType = MyFileType.ApplicationFileType, MyDataCategory.Lng1Data, MyDataCategory.Lng2Data))
            FileType = eFileType
            NumericType = MyNumericDataType.Int64
        End Sub
    End Class

End Namespace
