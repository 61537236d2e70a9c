' A title bar control that shows an image at its left, paints a name beside it and a middle title
' centred in the remaining width, and opens a URL when clicked. Setters store the value and call
' Invalidate, so OnPaint redraws from the fields; the image setter instead re-runs the resize
' layout. Fonts are created in Load, replaced and disposed by the LtdNameFont setter, and disposed
' again on Disposed. Resize pins the height at 60 pixels and makes the picture box at least 60
' pixels wide.
Imports System
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Drawing.SystemIcons
Imports System.Drawing.Drawing2D
Imports System.Array
Imports System.Drawing
Imports System.Windows.Forms.SystemInformation
Imports System.Security.Permissions
Imports lbDataAccessHelper

Public Class CtlLtdTitle

    Private m_LtdName As String = "示 例 公 司"
    Private m_LtdURL As String = "www.sample-company.example"

    Private m_LtdNameColor As Color = Color.Black
    Private m_MiddleTitleColor As Color = Color.Black

    ''' <summary>
    ''' Both fonts are owned by the control; a font handed to LtdNameFont is disposed when it is
    ''' later replaced or when the control is disposed.
    ''' </summary>
    Private m_LtdNameFont As Font = Nothing
    Private m_MiddleTitleFont As Font = Nothing

    Private m_MiddleTitle As String = "xxxx"


    Public Event ClickMe()

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The fonts not already assigned are created here; the middle title font stays Nothing until Load runs.
    ''' </summary>
    Private Sub CtlLtdTitle_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.DoubleBuffered = True

        ' A name font assigned before Load is kept, while the middle title font is always created
        ' here.
        If m_LtdNameFont Is Nothing Then m_LtdNameFont = New Font("Arial", 20, FontStyle.Bold)
        m_MiddleTitleFont = New Font("Arial", 14, FontStyle.Regular)

        Me.Cursor = Cursors.Hand

    End Sub

    Private Sub CtlLtdTitle_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not m_LtdNameFont Is Nothing Then
            m_LtdNameFont.Dispose()
            m_LtdNameFont = Nothing
        End If
        If Not m_MiddleTitleFont Is Nothing Then
            m_MiddleTitleFont.Dispose()
            m_MiddleTitleFont = Nothing
        End If
    End Sub

    Public Property LtdImg() As Image
        Get
            Return picLtd.Image
        End Get
        Set(ByVal Value As Image)
            ' The reference check avoids a needless layout pass; a new image re-runs Resize so the
            ' picture box width follows the image.
            If picLtd.Image Is Value Then
                Exit Property
            End If

            picLtd.Image = Value
            Me.CtlLtdTitle_Resize(Me, Nothing)
        End Set
    End Property

    Public Property LtdName() As String
        Get
            Return m_LtdName
        End Get
        Set(ByVal Value As String)
            If m_LtdName = Value Then
                Exit Property
            End If
            m_LtdName = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property LtdURL() As String
        Get
            Return m_LtdURL
        End Get
        Set(ByVal Value As String)
            If m_LtdURL = Value Then
                Exit Property
            End If
            ' No Invalidate is needed, because the URL is only used on click and never painted.
            m_LtdURL = Value
        End Set
    End Property

    Public Property MiddleTitle() As String
        Get
            Return m_MiddleTitle
        End Get
        Set(ByVal Value As String)
            If m_MiddleTitle = Value Then
                Exit Property
            End If
            m_MiddleTitle = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property LtdNameColor() As Color
        Get
            Return m_LtdNameColor
        End Get
        Set(ByVal Value As Color)
            If m_LtdNameColor.Equals(Value) Then
                Exit Property
            End If
            m_LtdNameColor = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property MiddleTitleColor() As Color
        Get
            Return m_MiddleTitleColor
        End Get
        Set(ByVal Value As Color)
            If m_MiddleTitleColor.Equals(Value) Then
                Exit Property
            End If
            m_MiddleTitleColor = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property LtdNameFont() As Font
        Get
            Return m_LtdNameFont
        End Get
        Set(ByVal Value As Font)
            ' The previous font is disposed before the new one is stored, so callers must not keep
            ' using a font after replacing it here.
            If m_LtdNameFont Is Value Then
                Exit Property
            End If

            If Not m_LtdNameFont Is Nothing Then
                m_LtdNameFont.Dispose()
                m_LtdNameFont = Nothing
            End If

            m_LtdNameFont = Value
            Me.Invalidate()
        End Set
    End Property


    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Nothing custom is drawn until Load creates the middle title font, and nothing after
        ' Disposed clears it.
        If m_MiddleTitleFont Is Nothing Then
            MyBase.OnPaint(e)
            Exit Sub
        End If

        Dim oMiddleTitleFont As Font
        Dim oLtdNameFont As Font
        Dim g As Graphics
        Dim oLtdNameSize As SizeF
        Dim oMiddleTitlefontSize As SizeF

        oMiddleTitleFont = m_MiddleTitleFont
        oLtdNameFont = m_LtdNameFont

        g = e.Graphics

        oLtdNameSize = g.MeasureString(LtdName, oLtdNameFont)

        ' Padding of 5 and 3 pixels is added to the measured name so the middle title keeps clear
        ' of it.
        oLtdNameSize.Width = oLtdNameSize.Width + 5
        oLtdNameSize.Height = oLtdNameSize.Height + 3

        oMiddleTitlefontSize = g.MeasureString(MiddleTitle, oMiddleTitleFont)

        Dim iSplit As Integer = 3


        ' Resize places picLtd at x 0, so its width equals its right edge. The name starts 3
        ' pixels past the picture and is centred vertically. The middle title is centred in the
        ' width after the picture, the padded name and 3 pixels. With picture 60, padded name 120,
        ' control 400 and title 100, the start is 183 and X = 183 + (400-183-100)/2 = 241.5, which
        ' the Integer conversion rounds to 242.
        Dim iLtdNameX As Integer = (picLtd.Right + iSplit)
        Dim iLtdNameY As Integer = ((Me.Height - oLtdNameSize.Height) / 2)
        Dim iMiddleTitleX As Integer = picLtd.Width + oLtdNameSize.Width + iSplit
        iMiddleTitleX = iMiddleTitleX + ((Me.Width - iMiddleTitleX - oMiddleTitlefontSize.Width) / 2)

        Dim iMiddleTitleY As Integer = ((Me.Height - oMiddleTitlefontSize.Height) / 2)


        Dim oLtdNamePoint As PointF = New Point(iLtdNameX, iLtdNameY + 1)
        Dim oMiddleTitlePoint As PointF = New Point(iMiddleTitleX, iMiddleTitleY)

        Dim oLtdNameBrush As SolidBrush = Nothing
        Dim oMiddleTitleBrush As SolidBrush = Nothing


        Try


            ' Each string is drawn only when non-empty. Drawing errors are swallowed and brushes
            ' are disposed in Finally, so the base OnPaint still runs.
            If Len(LtdName) > 0 Then
                oLtdNameBrush = New SolidBrush(LtdNameColor)
                g.DrawString(LtdName, oLtdNameFont, oLtdNameBrush, oLtdNamePoint)
            End If

            If Len(MiddleTitle) > 0 Then
                oMiddleTitleBrush = New SolidBrush(MiddleTitleColor)
                g.DrawString(MiddleTitle, oMiddleTitleFont, oMiddleTitleBrush, oMiddleTitlePoint)

            End If

        Catch ex As Exception
        Finally
            If Not (oLtdNameBrush Is Nothing) Then
                oLtdNameBrush.Dispose()
                oLtdNameBrush = Nothing
            End If
            If Not (oMiddleTitleBrush Is Nothing) Then
                oMiddleTitleBrush.Dispose()
                oMiddleTitleBrush = Nothing
            End If
        End Try

        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)


        MyBase.OnPaintBackground(e)
    End Sub

    ''' <summary>
    ''' ClickMe is raised first; the shell helper opens the URL only when it is non-empty.
    ''' </summary>
    Private Sub CtlLtdTitle_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        RaiseEvent ClickMe()
        If Len(m_LtdURL) > 0 Then
            lbnUtilities.CShellAPI.OpenFile(m_LtdURL)
        End If
    End Sub

    Private Sub CtlLtdTitle_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

        On Error Resume Next

        Dim iH As Integer = 60

        Dim iImg1Width As Integer
        Dim iImg2Width As Integer


        Me.SuspendLayout()

        ' A height other than 60 is overwritten; the Size change re-enters Resize once, and that
        ' pass finds the height already 60. On Error Resume Next lets the remaining steps run if
        ' one fails.
        Me.Size = New Size(Me.Width, iH)

        Me.picLtd.Location = New Point(0, 0)
        iImg1Width = iH
        If Not picLtd.Image Is Nothing Then
            iImg1Width = picLtd.Image.Width
        End If

        ' A 40-pixel image still gets a 60x60 box, while a 100-pixel image gets 100x60.
        If iImg1Width < iH Then
            iImg1Width = iH
        End If

        Me.picLtd.Size = New Size(iImg1Width, iH)


        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Clicks on the picture box reach this handler rather than the control's MouseClick, so the
    ''' same event-then-URL behaviour is repeated here.
    ''' </summary>
    Private Sub picLtd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picLtd.Click
        RaiseEvent ClickMe()
        If Len(m_LtdURL) > 0 Then
            lbnUtilities.CShellAPI.OpenFile(m_LtdURL)
        End If
    End Sub

End Class
