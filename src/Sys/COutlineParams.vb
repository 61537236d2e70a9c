Imports System.ComponentModel
Imports System.Drawing
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums


Namespace Sys

''' <summary>
''' Screen and chart colours page. Colours are kept as the Int32 from Color.ToArgb, so a colour's
''' name and known-colour identity are not stored, and every getter returns an unnamed Color.
''' </summary>
Public Class COutlineParams
    Inherits VIPCardLibrary.Sys.CCoreParameterBase

    ''' <summary>
    ''' MyBase.New receives the record first, and then m_FieldList names the colour columns. The
    ''' column of every property on this page appears in the list, so a new colour property needs
    ''' its column added here too.
    ''' </summary>
    Public Sub New(ByVal oRec As CCoreParameterTbl.CCoreParameterRecord)
        MyBase.New(oRec)
        ' Packing example: opaque red (A 255, R 255, G 0, B 0) is &HFFFF0000, which as a signed
        ' Int32 is -65536. Any colour with alpha above 127 is stored as a negative number.
        m_FieldList = "OT_BarItemQtyColor,OT_BarItemAmountColor,OT_ChartForeColor,OT_ChartBackColor," & _
            "OT_FormBackColor,QT_BarItemAddColor,QT_BarItemAddTotalColor,QT_BarItemSubColor," & _
            "QT_BarItemSubTotalColor,QT_BarBackColor,QT_NavBackColor,QT_FormBackColor"
    End Sub

    <Description("数量图表柱颜色"), Browsable(True), Category("Main")> _
    Public Property 数量图表柱颜色() As System.Drawing.Color
        Get
            ' FromArgb accepts any Int32. A stored 0 reads back as fully transparent black (alpha
            ' 0).
            Return System.Drawing.Color.FromArgb(ParamRecord.OT_BarItemQtyColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Color.Equals also compares named and known-colour state, not just ARGB. A named
            ' colour such as Color.Red never equals the unnamed colour rebuilt here, so choosing
            ' it marks the page changed even when the stored ARGB is the same.
            If Not Color.FromArgb(ParamRecord.OT_BarItemQtyColor).Equals(Value) Then
                ' ToArgb yields the same Int32 on both calls, so the typed field and the column
                ' end up identical.
                ParamRecord.OT_BarItemQtyColor = Value.ToArgb
                ParamRecord.Table.Fields("OT_BarItemQtyColor").Value = Value.ToArgb
                ' Changed is set after both writes. If the Fields lookup or assignment throws, the
                ' typed field already holds the new ARGB and the page is not flagged.
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("金额图表柱颜色"), Browsable(True), Category("Main")> _
    Public Property 金额图表柱颜色() As System.Drawing.Color
        Get
            ' Each call builds a new unnamed Color from the packed Int32. Example: a stored
            ' -16744448, which is &HFF008000, reads back as A 255, R 0, G 128, B 0.
            Return System.Drawing.Color.FromArgb(ParamRecord.OT_BarItemAmountColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' A value built with Color.FromArgb(255, 0, 128, 0) equals the rebuilt -16744448,
            ' because both are unnamed with the same ARGB. That assignment therefore skips the
            ' write.
            If Not Color.FromArgb(ParamRecord.OT_BarItemAmountColor).Equals(Value) Then
                ' ToArgb puts alpha in the top byte. Half-transparent blue (A 128, R 0, G 0, B
                ' 255) is &H800000FF, which is stored as the signed Int32 -2147483393.
                ParamRecord.OT_BarItemAmountColor = Value.ToArgb
                ParamRecord.Table.Fields("OT_BarItemAmountColor").Value = Value.ToArgb
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("图表前景颜色"), Browsable(True), Category("Main")> _
    Public Property 图表前景颜色() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(ParamRecord.OT_ChartForeColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If Not Color.FromArgb(ParamRecord.OT_ChartForeColor).Equals(Value) Then
                ParamRecord.OT_ChartForeColor = Value.ToArgb
                ParamRecord.Table.Fields("OT_ChartForeColor").Value = Value.ToArgb
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("图表背景颜色"), Browsable(True), Category("Main")> _
    Public Property 图表背景颜色() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(ParamRecord.OT_ChartBackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Color.Empty also packs to 0, but it does not equal Color.FromArgb(0), whose state
            ' marks its ARGB as set. Choosing Color.Empty when 0 is stored still writes 0 and
            ' marks the page changed.
            If Not Color.FromArgb(ParamRecord.OT_ChartBackColor).Equals(Value) Then
                ParamRecord.OT_ChartBackColor = Value.ToArgb
                ParamRecord.Table.Fields("OT_ChartBackColor").Value = Value.ToArgb
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("窗口背景颜色"), Browsable(True), Category("Main")> _
    Public Property 窗口背景颜色() As System.Drawing.Color
        Get
            ' The getter, the setter, the Fields string and m_FieldList all name OT_FormBackColor.
            ' A rename must change all four together.
            Return System.Drawing.Color.FromArgb(ParamRecord.OT_FormBackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If Not Color.FromArgb(ParamRecord.OT_FormBackColor).Equals(Value) Then
                ParamRecord.OT_FormBackColor = Value.ToArgb
                ParamRecord.Table.Fields("OT_FormBackColor").Value = Value.ToArgb
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("图表柱增加颜色"), Browsable(True), Category("Main")> _
    Public Property 图表柱增加颜色() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(ParamRecord.QT_BarItemAddColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Alpha is part of the compared ARGB. Opaque green and the same green at alpha 128
            ' differ, so switching between them is written.
            If Not Color.FromArgb(ParamRecord.QT_BarItemAddColor).Equals(Value) Then
                ParamRecord.QT_BarItemAddColor = Value.ToArgb
                ParamRecord.Table.Fields("QT_BarItemAddColor").Value = Value.ToArgb
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("图表柱增加汇总颜色"), Browsable(True), Category("Main")> _
    Public Property 图表柱增加汇总颜色() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(ParamRecord.QT_BarItemAddTotalColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If Not Color.FromArgb(ParamRecord.QT_BarItemAddTotalColor).Equals(Value) Then
                ' The same ToArgb result goes to both targets. A named colour such as Color.Red
                ' also packs to -65536, so storing it loses only its name, and later reads return
                ' an unnamed colour.
                ParamRecord.QT_BarItemAddTotalColor = Value.ToArgb
                ParamRecord.Table.Fields("QT_BarItemAddTotalColor").Value = Value.ToArgb
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("图表柱扣除颜色"), Browsable(True), Category("Main")> _
    Public Property 图表柱扣除颜色() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(ParamRecord.QT_BarItemSubColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If Not Color.FromArgb(ParamRecord.QT_BarItemSubColor).Equals(Value) Then
                ParamRecord.QT_BarItemSubColor = Value.ToArgb
                ParamRecord.Table.Fields("QT_BarItemSubColor").Value = Value.ToArgb
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("图表柱扣除汇总颜色"), Browsable(True), Category("Main")> _
    Public Property 图表柱扣除汇总颜色() As System.Drawing.Color
        Get
            ' The getter does no range or alpha check. Any Int32 in the record reads back as some
            ' colour.
            Return System.Drawing.Color.FromArgb(ParamRecord.QT_BarItemSubTotalColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If Not Color.FromArgb(ParamRecord.QT_BarItemSubTotalColor).Equals(Value) Then
                ParamRecord.QT_BarItemSubTotalColor = Value.ToArgb
                ParamRecord.Table.Fields("QT_BarItemSubTotalColor").Value = Value.ToArgb
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("图表柱背景颜色"), Browsable(True), Category("Main")> _
    Public Property 图表柱背景颜色() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(ParamRecord.QT_BarBackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' The read-back colour is unnamed, so only a named or Empty value, or a different
            ' ARGB, gets past this test.
            If Not Color.FromArgb(ParamRecord.QT_BarBackColor).Equals(Value) Then
                ParamRecord.QT_BarBackColor = Value.ToArgb
                ParamRecord.Table.Fields("QT_BarBackColor").Value = Value.ToArgb
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property

    <Description("导航背景颜色"), Browsable(True), Category("Main")> _
    Public Property 导航背景颜色() As System.Drawing.Color
        Get
            ' Each getter reads only the typed record field and never the Table.Fields column. The
            ' setters keep the two in step by writing both.
            Return System.Drawing.Color.FromArgb(ParamRecord.QT_NavBackColor)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            If Not Color.FromArgb(ParamRecord.QT_NavBackColor).Equals(Value) Then
                ParamRecord.QT_NavBackColor = Value.ToArgb
                ParamRecord.Table.Fields("QT_NavBackColor").Value = Value.ToArgb
                ' Changed is set only after both targets hold the new ARGB, the same order used
                ' for every colour on this page.
                Changed = lbeYesNo.Yes
            End If
        End Set
    End Property
End Class

End Namespace
