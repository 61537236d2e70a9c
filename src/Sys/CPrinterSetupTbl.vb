' Maps the Sys_PrinterSetup table, which holds print layout settings for each print category:
' paper type, page size, orientation, margins, and title and footer text. The table class declares
' the columns, supplies combo-box choices for paper type and orientation, and creates
' CPrinterSetupRecord instances through OnNewRecord. NewTable builds a fresh table for the same
' App. The nested record keeps typed copies of the columns, sets defaults such as 5 for every
' margin in its constructor, and moves values between itself and the table's field collection in
' SyncWithFields.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper

Imports VIPCardLibrary.Enums

Namespace Sys

Public Class CPrinterSetupTbl
    Inherits TShopOwnerMainTbl

    '-----------------------------------------------------------------------------------
    ' ** 构造函数.
    '-----------------------------------------------------------------------------------  
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_PrinterSetup", False)

        TableText = "打印机设置文件"
        Dim oField As TField

        With Me.Fields
            ' ShopOwnerUserID and PrintCategoryID are both marked as primary key, so a row is
            ' identified by the pair of owner and print category.
            oField = .AddTextField("ShopOwnerUserID", "ShopOwnerUserID", 10)
            oField.IsPrimaryKey = True

            oField = .AddNumericField("PrintCategoryID", "PrintCategoryID", MyNumericDataType.Integer_ByteSigned, 0)
            oField.IsPrimaryKey = True

            ' Paper type is stored as a signed byte. The combo maps codes 2, 4, 5, 1 and 6 to A3,
            ' A4, A5, custom paper and letter paper, in that display order rather than numeric
            ' order.
            oField = .AddNumericField("PaperType", "页面类型", MyNumericDataType.Integer_ByteSigned, 0)            'lbePaperType
            oField.ComboBoxFillItems.Add(2, "A3纸", "")
            oField.ComboBoxFillItems.Add(4, "A4纸", "")
            oField.ComboBoxFillItems.Add(5, "A5纸", "")
            oField.ComboBoxFillItems.Add(1, "自定义纸张", "")
            oField.ComboBoxFillItems.Add(6, "信纸", "")

            oField = .AddNumericField("DefaultPrinterID", "DefaultPrinterID", MyNumericDataType.Integer_Int32, 0)

            ' The record holds width and height as Single values, which SyncWithFields writes into
            ' these unsigned integer columns; the trailing note says page width is usually rounded
            ' up.
            oField = .AddNumericField("PageWidth", "页面宽度(豪米)", MyNumericDataType.Integer_UInt32, 0) '通常页宽向上取整
            oField = .AddNumericField("PageHeight", "页面高度(豪米)", MyNumericDataType.Integer_UInt32, 0)
            ' Orientation codes are 1 for portrait and 2 for landscape, and new records default to
            ' lbeOrientation.Portrait.
            oField = .AddNumericField("Orientation", "打印方向", MyNumericDataType.Integer_ByteSigned, 0)     'lbeOrientation
            oField.ComboBoxFillItems.Add(1, "纵向", "")
            oField.ComboBoxFillItems.Add(2, "横向", "")

            ' The field default passed here is 0, while the trailing 5 matches the margin value
            ' the record constructor sets.
            oField = .AddNumericField("MarginLeft", "左边距(豪米)", MyNumericDataType.Integer_UInt32, 0) '5
            oField = .AddNumericField("MarginTop", "顶边距(豪米)", MyNumericDataType.Integer_UInt32, 0) '5
            oField = .AddNumericField("MarginRight", "右边距(豪米)", MyNumericDataType.Integer_UInt32, 0) '5
            oField = .AddNumericField("MarginBottom", "底边距(豪米)", MyNumericDataType.Integer_UInt32, 0) '5

            ' The trailing notes match the TitleText and FooterText defaults set in the record
            ' constructor.
            oField = .AddTextField("TitleText", "打印标题", 50) 'XXX
            oField = .AddTextField("FooterText", "打印页脚", 50) '敬请保留本小票！
        End With

    End Sub

    '-----------------------------------------------------------------------------------
    ' ** Add、Edit时将一些默认默认生成一些值
    '-----------------------------------------------------------------------------------
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CPrinterSetupRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CPrinterSetupTbl(Me.App)
    End Function

    Public Class CPrinterSetupRecord
        Inherits TShopOwnerMainRecord

        ''' <summary>
        ''' The enum-typed members are filled from the byte columns by implicit conversion when
        ''' SyncWithFields reads from the fields.
        ''' </summary>
        Public PrintCategoryID As lbePrinterCateg
        Public PaperType As lbePaperType
        Public DefaultPrinterID As Integer
        Public PageWidth As Single
        Public PageHeight As Single
        Public Orientation As lbeOrientation
        Public MarginLeft As Single
        Public MarginTop As Single
        Public MarginRight As Single
        Public MarginBottom As Single
        Public TitleText As String
        Public FooterText As String


        ''' <summary>
        ''' New records start as a normal-printer A4 portrait layout with zero page size, 5 on every
        ''' margin, and fixed title and footer text.
        ''' </summary>
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TShopOwnerMainTbl))

            Me.PrintCategoryID = lbePrinterCateg.NormalPrinter
            Me.PaperType = lbePaperType.ptA4
            Me.DefaultPrinterID = 0
            Me.PageWidth = 0.0F
            Me.PageHeight = 0.0F
            Me.Orientation = lbeOrientation.Portrait
            Me.MarginLeft = 5.0F
            Me.MarginTop = 5.0F
            Me.MarginRight = 5.0F
            Me.MarginBottom = 5.0F
            Me.TitleText = "XXX"
            Me.FooterText = "敬请保留本小票！"
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            ' MyBase.SyncWithFields runs first; record-to-field writes ShopOwnerUserID, but the
            ' field-to-record branch does not read it back here.
            With Me.Table.Fields
                If bRecordToField Then
                    .Item("ShopOwnerUserID").Value = Me.ShopOwnerUserID
                    .Item("PrintCategoryID").Value = Me.PrintCategoryID
                    .Item("PaperType").Value = Me.PaperType
                    .Item("DefaultPrinterID").Value = Me.DefaultPrinterID
                    .Item("PageWidth").Value = Me.PageWidth
                    .Item("PageHeight").Value = Me.PageHeight
                    .Item("Orientation").Value = Me.Orientation
                    .Item("MarginLeft").Value = Me.MarginLeft
                    .Item("MarginTop").Value = Me.MarginTop
                    .Item("MarginRight").Value = Me.MarginRight
                    .Item("MarginBottom").Value = Me.MarginBottom
                    .Item("TitleText").Value = Me.TitleText
                    .Item("FooterText").Value = Me.FooterText
                Else
                    Me.PrintCategoryID = .Item("PrintCategoryID").Value
                    Me.PaperType = .Item("PaperType").Value
                    Me.DefaultPrinterID = .Item("DefaultPrinterID").Value
                    Me.PageWidth = .Item("PageWidth").Value
                    Me.PageHeight = .Item("PageHeight").Value
                    Me.Orientation = .Item("Orientation").Value
                    Me.MarginLeft = .Item("MarginLeft").Value
                    Me.MarginTop = .Item("MarginTop").Value
                    Me.MarginRight = .Item("MarginRight").Value
                    Me.MarginBottom = .Item("MarginBottom").Value
                    Me.TitleText = .Item("TitleText").Value
                    Me.FooterText = .Item("FooterText").Value
                End If
            End With

        End Sub

        ''' <summary>
        ''' Nothing beyond the base is generated, because there is no numeric ID to allocate: the
        ''' key is the owner and print category pair.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()

        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()

        End Sub


    End Class

End Class

End Namespace
