Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys
''' <summary>
''' Names the physical table of a user-defined expand table (a Sys_Table row, by TableType and
''' TableID). The "zzz_" prefix marks user tables, which a cache application keeps; the register is
''' part of the name because TableIDs are counted per register: member table 3 of register 1 is
''' "zzz_MemberTbl_1_3".
''' </summary>
Public Class CCreateTableSql
    Private m_TableName As String

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal eTableType As Enums.lbeTableType, ByVal nTableID As Integer)
        m_TableName = "zzz_" & Mid(eTableType.ToString(), 3) & "_" & oApp.RegisterID & "_" & nTableID
    End Sub

    Public ReadOnly Property TableName() As String
        Get
            Return m_TableName
        End Get
    End Property

    ''' <summary>
    ''' Creates the physical table with the stored columns of oTable, the expand table built over this
    ''' definition (TExpandTableTbl: the base columns, the parent's key and Field1..FieldN), keyed by
    ''' its key fields. The host marks the Sys_Table row TableCreated afterwards.
    ''' </summary>
    Public Function CreateTable(ByVal oTable As TTableBase) As Boolean
        Dim oCols As New List(Of String), oKeys As New List(Of String)
        For i As Integer = 0 To oTable.Fields.UBound
            With oTable.Fields(i)
                If .IsTableField() Then
                    oCols.Add(.Name & " " & pSqlType(oTable.Fields(i)))
                    If .IsPrimaryKey Then oKeys.Add(.Name)
                End If
            End With
        Next
        If oKeys.Count > 0 Then oCols.Add("primary key (" & String.Join(",", oKeys) & ")")
        oTable.DB.ExecSql("create table " & m_TableName & " (" & String.Join(", ", oCols) & ")")
        Return Not oTable.DB.HasError()
    End Function

    Private Shared Function pSqlType(ByVal oField As TField) As String
        Select Case oField.MyDataCategory
            Case MyDataCategory.NumericData
                Select Case oField.NumericType
                    Case MyNumericDataType.Int64 : Return "bigint"
                    Case MyNumericDataType.Money : Return "money"
                    Case MyNumericDataType.Single, MyNumericDataType.NDT_Double : Return "float"
                    Case Else : Return "int"
                End Select
            Case MyDataCategory.DateTimeData : Return "datetime"
            Case MyDataCategory.Lng1Data, MyDataCategory.Lng2Data : Return "int"
            Case MyDataCategory.Lng8Data, MyDataCategory.Image32K, MyDataCategory.ImageUnLimited : Return "image"
            Case Else : Return If(oField.DataLength > 0, "nvarchar(" & oField.DataLength & ")", "ntext")
        End Select
    End Function
End Class
End Namespace
