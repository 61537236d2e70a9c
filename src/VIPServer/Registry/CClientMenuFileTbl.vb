#Region "Imports"
Imports lbnDataAccess = lbDataAccessHelper.lbnDataAccess
Imports lbnDatabase = lbDataAccessHelper.lbnDatabase
Imports lbnUtilities = lbDataAccessHelper.lbnUtilities
#End Region

Namespace VIPServer.Registry

  ''' <summary>
  ''' Contains the file name of the client menu.  The client menu file
  ''' is created by the primary user of the PC.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class CClientMenuFileTbl
    Inherits TVIPCardTable

    Public Class CClientMenuFileRecord
      Inherits TVIPCardRecord

      Public PCName As String = ""
      Public UserID As Integer = 0
      Public ClientMenuFile As String = ""

      Public Sub New(ByVal oTable As lbnDataAccess.TTableBase)
        ' DirectCast throws InvalidCastException unless the table is a TVIPCardTable, so only VIP
        ' card tables may own this record.
        MyBase.New(DirectCast(oTable, TVIPCardTable))
      End Sub

      ''' <summary>
      ''' Copies the fields and record properities. It also copies the values.
      ''' </summary>
      ''' <param name="bRecordToField"></param>
      ''' <remarks></remarks>
      Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        ' The base class syncs its own property sets first, which leaves only the values for the
        ' three fields below.
        MyBase.SyncWithFields(bRecordToField)

        '* Sync the field with the record properties.  I only need to do 
        '* the values here since all the other sets of properties are the
        '* same.
        With Table.Fields
          If bRecordToField Then
            '* A missing field is a bug.  That is, the table definitation would
            '* have been changed and the record class not changed.
            .Item("PCName").Value = Me.PCName
            .Item("UserID").Value = Me.UserID
            .Item("ClientMenuFile").Value = Me.ClientMenuFile
          Else
            ' CStr and CInt throw on DBNull, so these columns must hold a value before a read back
            ' from the fields.
            Me.PCName = CStr(.Item("PCName").Value)
            Me.UserID = CInt(.Item("UserID").Value)
            Me.ClientMenuFile = CStr(.Item("ClientMenuFile").Value)
          End If
        End With
      End Sub

      ''' <summary>
      ''' Initize the add of the record.  This method is here to export wiht
      ''' the My Template.
      ''' </summary>
      ''' <remarks></remarks>
      Public Overrides Sub GenerateValuesForNewRecord()
        '* Call MyBase.GenerateValuesForNewRecord.
        MyBase.GenerateValuesForNewRecord()
      End Sub

      ''' <summary>
      ''' Modify any values for modifing a record. This method is not needed but
      ''' is put in for internal documentaition.
      ''' </summary>
      ''' <remarks></remarks>
      Public Overrides Sub GenerateValuesForModify()
        MyBase.GenerateValuesForModify()
      End Sub

    End Class

    Public Sub New(ByVal oApp As TCommonApplicationLib)
      MyBase.New(oApp, "VIP_ClientMenuFile")

      Me.TableText = "客户段菜单文件名"  'The table's text or short description.
      With Me.Fields
        With .AddTextField("PCName", "PCName", 100)
          ' PCName is the only key field, so the table holds one row per PC name, and a second
          ' user on the same PC replaces the first row instead of adding another.
          .IsPrimaryKey = True
        End With

        '* Create all primary keys before any other fields having other
        '* special fields.
        With .AddNumericField("UserID", "UserID", lbnDataAccess.MyNumericDataType.Integer, 0, 0)
        End With

        With .AddTextField("ClientMenuFile", "ClientMenuFile", 300)
        End With
      End With
    End Sub

    ''' <summary>
    ''' Implements allow a table to generate values for fields.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, _
        ByVal e As lbnDataAccess.CUserFuncArgs) As Boolean
    End Function

    ''' <summary>
    ''' A table's method of instanting a new record.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
      ' Each record is created from this table, so the field names used in SyncWithFields always
      ' match those added in the constructor.
      Return New CClientMenuFileRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbnDataAccess.TTableBase
      ' The copy runs the full constructor again, so it gets the same table name and fields.
      Return New CClientMenuFileTbl(Me.App)
    End Function
  End Class
End Namespace
