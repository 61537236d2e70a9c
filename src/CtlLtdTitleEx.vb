' A title bar variant that shows a second image centred in the remaining width instead of painted
' text, and opens a URL when clicked. Setting either image re-runs the resize layout. That layout
' fixes the height at C_ImageHeight, sizes each picture box to its image width, and then centres
' the middle box.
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

Public Class CtlLtdTitleEx

    Private m_LtdName As String = "示 例 公 司"
    Private m_LtdURL As String = "www.sample-company.example"

    Private m_LtdNameColor As Color = Color.Black
    Private m_LtdURLColor As Color = Color.Black

    ''' <summary>
    ''' Fixed height for the control and both picture boxes, and the width used for a box with no
    ''' image.
    ''' </summary>
    Private C_ImageHeight As Integer = 60

    Public Event ClickMe()

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub CtlLtdTitle_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.DoubleBuffered = True

        Me.Cursor = Cursors.Hand

    End Sub

    Public Property LtdImg() As Image
        Get
            Return picLtd.Image
        End Get
        Set(ByVal Value As Image)
            If picLtd.Image Is Value Then
                Exit Property
            End If

            picLtd.Image = Value
            Me.CtlLtdTitle_Resize(Me, Nothing)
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
            ' The URL is read only on click, so nothing needs repainting.
            m_LtdURL = Value
        End Set
    End Property

    Public Property MiddleImg() As Image
        Get
            Return picMiddle.Image
        End Get
        Set(ByVal Value As Image)
            If picMiddle.Image Is Value Then
                Exit Property
            End If

            picMiddle.Image = Value
            Me.CtlLtdTitle_Resize(Me, Nothing)
        End Set
    End Property


    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)

        MyBase.OnPaintBackground(e)
    End Sub

    ''' <summary>
    ''' The control surface and picLtd both raise ClickMe and then open a non-empty URL.
    ''' </summary>
    Private Sub CtlLtdTitle_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        RaiseEvent ClickMe()
        If Len(m_LtdURL) > 0 Then
            lbnUtilities.CShellAPI.OpenFile(m_LtdURL)
        End If
    End Sub

    Private Sub CtlLtdTitle_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

        On Error Resume Next

        Dim iImg1Width As Integer
        Dim iImg2X As Integer
        Dim iImg2Width As Integer


        Me.SuspendLayout()


        ' The height is forced back to C_ImageHeight on every resize.
        Me.Size = New Size(Me.Width, C_ImageHeight)

        Me.picLtd.Location = New Point(0, 0)
        iImg1Width = C_ImageHeight
        If Not picLtd.Image Is Nothing Then
            iImg1Width = picLtd.Image.Width
        End If
        Me.picLtd.Size = New Size(iImg1Width, C_ImageHeight)

        ' Unlike CtlLtdTitle, there is no minimum width here: a 40-pixel image gives a 40-pixel
        ' box, and only a missing image gives C_ImageHeight.
        iImg2Width = C_ImageHeight
        If Not picMiddle.Image Is Nothing Then
            iImg2Width = picMiddle.Image.Width
        End If
        Me.picMiddle.Size = New Size(iImg2Width, C_ImageHeight)

        ' The middle box is centred in the space right of picLtd; with control 400, picLtd 60 and
        ' middle 100, X = 60 + (400-60-100)/2 = 180.
        iImg2X = picLtd.Right + ((Me.Width - picLtd.Width - picMiddle.Width) / 2)

        Me.picMiddle.Location = New Point(iImg2X, 0)


        Me.ResumeLayout()

    End Sub

    Private Sub picLtd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picLtd.Click
        RaiseEvent ClickMe()
        If Len(m_LtdURL) > 0 Then
            lbnUtilities.CShellAPI.OpenFile(m_LtdURL)
        End If
    End Sub

End Class
