''' <summary>
''' Carries a read-only button creation mode, fixed at construction; the parameterless constructor
''' keeps AutoJudgeButtonType.
''' </summary>
Public Class CAddButtonArgs

    Protected m_CreateButtonMode As Enums.lbeCreateButtonMode = Enums.lbeCreateButtonMode.AutoJudgeButtonType
    Public ReadOnly Property CreateButtonMode() As Enums.lbeCreateButtonMode
        Get
            Return m_CreateButtonMode
        End Get
    End Property


    Public Sub New()
    End Sub

    Public Sub New(ByVal e As Enums.lbeCreateButtonMode)
        m_CreateButtonMode = e
    End Sub

End Class
