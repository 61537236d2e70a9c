' Stores string values in VIP_INI_TABLE keyed by section and key. Its main use is saving the Note
' text of InsightWindowLabel controls on a form, with the form's Name as the section and each
' label's Name as the key. LoadFromForm inserts rows only for labels that have no stored row.
' ApplyToForm loads the section and copies stored values back into matching labels. The
' table-level SectionKey both filters SelectAll and fills the section of new records.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys
    Public Class CIniTable
        Inherits TVIPCardTable

        ''' <summary>
        ''' One entry: SectionKey plus TKey is the composite key, and TValue holds the text.
        ''' </summary>
        Public Class CIniRecord
            Inherits TVIPCardRecord
            Public SectionKey As String = ""
            Public TKey As String = ""
            Public TValue As String = ""
            Public ValueType As Integer = 0

            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub
            ''' <summary>
            ''' Sets the key and loads the row at once. The GetDetail result is discarded, so the
            ''' caller cannot tell from this constructor whether a row existed.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase, ByVal sSectionKey As String, ByVal sKey As String)
                MyBase.New(oTable)
                SectionKey = sSectionKey
                TKey = sKey
                Call GetDetail()
            End Sub
            ''' <summary>
            ''' Field names are the upper-case names defined in the table constructor.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)

                Dim oFieldList As TFieldList = Table.Fields
                With oFieldList
                    If bRecordToField Then
                        .Item("SECTIONKEY").Value = SectionKey
                        .Item("TKEY").Value = TKey
                        .Item("TVALUE").Value = TValue
                        .Item("VALUETYPE").Value = ValueType
                    Else
                        SectionKey = .Item("SECTIONKEY").Value
                        TKey = .Item("TKEY").Value
                        TValue = .Item("TVALUE").Value
                        ValueType = .Item("VALUETYPE").Value
                    End If
                End With
            End Sub
            ''' <summary>
            ''' A non-empty table SectionKey overrides whatever section the caller set on a new
            ''' record. An empty one leaves the record's own value.
            ''' </summary>
            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                Dim oIniT As CIniTable = CType(Me.Table, CIniTable)
                If Len(oIniT.SectionKey) > 0 Then
                    SectionKey = oIniT.SectionKey
                End If
            End Sub
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
        End Class

        Private m_SectionKey As String = ""

        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sSectionKey As String)
            MyBase.New(oApp, "VIP_INI_TABLE")

            m_SectionKey = sSectionKey

            ' SECTIONKEY and TKEY together form the primary key. The insert/modify time fields are
            ' added last.
            With Me.Fields
                With .AddTextField("SECTIONKEY", "段名称", 100)
                    .IsPrimaryKey = True
                End With
                With .AddTextField("TKEY", "数据名称", 100)
                    .IsPrimaryKey = True
                End With
                .AddNumericField("VALUETYPE", "值类型", MyNumericDataType.mntInteger4)
                With .AddTextField("TVALUE", "数据值", 200)
                    .ShowInGrid = True
                End With
                Call Me.AddInsertModifyTimeFds()
            End With
        End Sub
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            Me.New(oApp, "")
        End Sub
        ReadOnly Property SectionKey() As String
            Get
                Return m_SectionKey
            End Get
        End Property
        Public Overrides Function GenValuesForRecAddModify(sender As Object, e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
            Return False
        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CIniRecord(Me)
        End Function
        ''' <summary>
        ''' The copy is built with an empty section key, so its SelectAll uses the base where
        ''' segment.
        ''' </summary>
        Public Overrides Function NewTable() As TTableBase
            Return New CIniTable(Me.App)
        End Function
        ''' <summary>
        ''' With SectionKey "FrmMain" this yields "SECTIONKEY=" followed by DB.AddNC("FrmMain"). An
        ''' empty key falls back to the base segment.
        ''' </summary>
        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            If Len(Me.SectionKey) > 0 Then
                Return "SECTIONKEY=" & DB.AddNC(SectionKey)
            Else
                Return MyBase.OnGetWhereSegment_SelectAll()
            End If

        End Function
        Sub LoadFromForm(ByVal oForm As Form)
            ' The form's Name becomes the section for every record created below.
            m_SectionKey = oForm.Name
            Dim lstAllLabels As New List(Of InsightWindowLabel)
            pListInsightLabels(oForm, lstAllLabels)

            ' Only the in-memory rows are cleared; nothing is deleted from the database here.
            Me.Rows.Clear()
            For I = 0 To lstAllLabels.Count - 1
                Dim oLabel As InsightWindowLabel = lstAllLabels.Item(I)
                With CType(NewRecord(), CIniRecord)
                    .SectionKey = m_SectionKey
                    .TKey = oLabel.Name
                    ' Inserts only keys that have no row, so stored values are not overwritten by
                    ' the label's current Note on later calls.
                    If Not .GetDetail Then
                        .ValueType = 0
                        .TValue = oLabel.Note
                        .SubmitExtend()
                    End If
                End With
            Next
            lstAllLabels = Nothing
        End Sub
        Sub ApplyToForm(ByVal oForm As Form)
            ' The section is switched to this form's name before loading.
            ' OnGetWhereSegment_SelectAll restricts to that section when it is non-empty.
            m_SectionKey = oForm.Name
            LoadFromTable()

            Dim lstAllLabels As New List(Of InsightWindowLabel)
            pListInsightLabels(oForm, lstAllLabels)

            Dim oCurRec As CIniRecord = Nothing
            Dim nCurRec As Integer = 0
            For I = 0 To lstAllLabels.Count - 1
                Dim oLabel As InsightWindowLabel = lstAllLabels.Item(I)
                ' Linear scan where the first row with a matching TKey wins. A label with no
                ' matching row keeps its current Note.
                For nCurRec = 0 To Me.Rows.UBound
                    oCurRec = CType(Me.Rows(nCurRec), CIniRecord)
                    If oCurRec.TKey = oLabel.Name Then
                        oLabel.Note = oCurRec.TValue
                        Exit For
                    End If
                Next
            Next
            lstAllLabels = Nothing
        End Sub
        ''' <summary>
        ''' Depth-first walk in Controls order. A label is collected only when LabelType is below 1,
        ''' and its own children are not visited. Other controls are searched recursively.
        ''' </summary>
        Private Sub pListInsightLabels(ByVal oControl As Control, ByVal oList As List(Of InsightWindowLabel))
            Dim oCurControl As Control
            Dim I As Integer
            If TypeOf (oControl) Is InsightWindowLabel Then
                Dim oLabel As InsightWindowLabel = oControl
                If oLabel.LabelType < 1 Then
                    oList.Add(oLabel)
                End If
            Else
                If oControl.Controls.Count > 0 Then
                    For I = 0 To oControl.Controls.Count - 1
                        oCurControl = oControl.Controls.Item(I)
                        pListInsightLabels(oCurControl, oList)
                    Next
                End If
            End If
        End Sub
    End Class
End Namespace
