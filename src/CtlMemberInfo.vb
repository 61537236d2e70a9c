' User control that shows one member's card, profile, grade and stored balances. Init binds fields
' of the member table and its member data table to the child controls of the same names.
' SetValuesToControl then pushes a record into those controls and overrides a few of their texts.
' When the record is not valid, the layout panel is hidden and OnPaint draws the background text
' instead. Init must run before SetValuesToControl.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.CFormat
Imports VIPCardLibrary.Sales

Public Class CtlMemberInfo
    ''' <summary>
    ''' Set by Init; SetValuesToControl shows a message and does nothing while it is Nothing.
    ''' </summary>
    Private m_MemberTable As CMemberTbl
    Private m_lblWidth As Integer = 0
    ''' <summary>
    ''' Default text painted in place of the hidden layout panel when no valid member is shown.
    ''' </summary>
    Private m_BackgroudText As String = "请先刷卡选择会员......"

    Public ReadOnly Property MemberTable() As CMemberTbl
        Get
            Return Me.m_MemberTable
        End Get
    End Property

    Public Property BackgroudText() As String
        Get
            Return m_BackgroudText
        End Get
        Set(ByVal Value As String)
            ' Invalidates only on an actual change, so OnPaint redraws with the new text.
            If m_BackgroudText <> Value Then
                m_BackgroudText = Value
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Sub Init(ByVal oMemberTbl As CMemberTbl, ByVal bEmptyControls As Boolean)
        m_MemberTable = oMemberTbl
        Dim oMemberRecord As CMemberTbl.CMemberRecord
        With m_MemberTable.Fields
            .Item("CardNo").AttachControl(Me.CardNo)
            .Item("MemberName").AttachControl(Me.MemberName)
            .Item("MobilePhoneNo").AttachControl(Me.MobilePhoneNo)
            .Item("Birthday").AttachControl(Me.Birthday)
            .Item("MemberGradeID").AttachControl(Me.MemberGradeID)
            .Item("Cut_Off_Date").AttachControl(Me.Cut_Off_Date)
            .Item("State").AttachControl(Me.State)
        End With

        With m_MemberTable.MemberDataTbl.Fields
            .Item("StoredScoreQty").AttachControl(Me.StoredScoreQty)
            .Item("StoredValueAmount").AttachControl(Me.StoredValueAmount)
        End With

        ' With bEmptyControls, a fresh record in the Added state goes through SetValuesToControl;
        ' its IsValid result decides whether empty fields or the background text appear.
        If bEmptyControls Then
            oMemberRecord = CType(m_MemberTable.NewRecord(lbeRecordState.Added), CMemberTbl.CMemberRecord)
            Me.SetValuesToControl(oMemberRecord)
        End If
    End Sub

    Public Sub SetValuesToControl(ByVal oMemberRecord As CMemberTbl.CMemberRecord)
        If Me.m_MemberTable Is Nothing Then
            MsgBox("Please call Init First", MsgBoxStyle.Critical)
            Exit Sub
        End If
        ' An invalid record hides the grid and invalidates so OnPaint draws the background text;
        ' no field values are written then.
        If oMemberRecord.IsValid() Then
            Me.TableLayoutPanel1.Visible = True
        Else
            Me.TableLayoutPanel1.Visible = False
            Me.Invalidate()
            Exit Sub
        End If
        ' Values are loaded into the fields before formatted text goes to the bound controls; the
        ' member data record follows the same order.
        oMemberRecord.SetValuesToFields()
        oMemberRecord.SetFormatedTextToControls()

        oMemberRecord.MemberDataRecord.SetValuesToFields()
        oMemberRecord.MemberDataRecord.SetFormatedTextToControls()

        ' These assignments run after the formatted-text step and replace what it wrote, e.g. the
        ' grade becomes its name followed by the discount text in parentheses.
        Dim oGradeRecord As CMemberGradeTbl.CMemberGradeRecord = oMemberRecord.GetGradeRecord()
        Me.MemberGradeID.Text = oGradeRecord.GradeName & "(" & oGradeRecord.GetDiscountText() & ")"
        oGradeRecord = Nothing
        Me.Birthday.Text = oMemberRecord.GetBirthDay()
        Me.StoredValueAmount.Text = FormatMoney(oMemberRecord.MemberDataRecord.StoredValueAmount)
        ' A cut-off date at or before CFormat.MinValidedDate is shown as a fixed no-expiry text
        ' instead of a date.
        If oMemberRecord.Cut_Off_Date <= CFormat.MinValidedDate() Then
            Me.Cut_Off_Date.Text = "永久有效"
        End If
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        If Not Me.TableLayoutPanel1.Visible Then
            Dim strString As String = BackgroudText
            Dim fBrush As Brush = System.Drawing.Brushes.Brown

            Dim fStringSize As SizeF = e.Graphics.MeasureString(strString, StoredValueAmount.Font)
            Dim fX As Integer
            Dim fY As Integer
            ' Centres the text vertically, raised by 2: a height of 60 and a text height of 16
            ' give (60-16)/2-2 = 20. The x position stays fixed at 20.
            fY = CInt(0 + (Me.Height - fStringSize.Height) / 2 - 2)

            fX = 20
            e.Graphics.DrawString(strString, StoredValueAmount.Font, fBrush, fX, fY)
        End If
    End Sub

    Private Sub TableLayoutPanel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TableLayoutPanel1.Paint

    End Sub

    Private Sub CtlMemberInfo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub
End Class
