' Defines the table schema for VIP_COMPANYINFO: a hidden integer key, several captioned text
' fields, the base's insert and modify time fields, and two image fields. The nested record class
' mirrors those fields as public members and copies them in either direction through
' SyncWithFields. OnNewRecord and NewTable let the base class create typed records and fresh table
' instances. A new record that has no ID yet is given one above the current maximum, and the
' record answers False to every before-delete check.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Sys
    Public Class CCompanyInfoTable
        Inherits TVIPCardTable
        Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp, "VIP_COMPANYINFO")

            With Fields
                Dim oFld As TField
                ' COMPANYID is the primary key and is not shown in grids. The record class fills
                ' it in GenerateValuesForNewRecord.
                oFld = .AddNumericField("COMPANYID", "companyid", MyNumericDataType.Int)
                oFld.ShowInGrid = False
                oFld.IsPrimaryKey = True

                ' The captions are the display names and the numbers are maximum text lengths.
                ' SyncWithFields reads each field back by these same upper-case names.
                oFld = .AddTextField("COMPANYNAME", "公司/店铺名称", 50)
                oFld = .AddTextField("PHONENO", "联系电话", 35)
                oFld = .AddTextField("ADRESSLINE1", "详细地址行1", 35)
                oFld = .AddTextField("ADRESSLINE2", "详细地址行2", 35)
                oFld = .AddTextField("ADRESSLINE3", "详细地址行3", 35)
                oFld = .AddTextField("EMAILADDRESS", "邮箱地址", 70)
                oFld = .AddTextField("WWWADDRESS", "公司网址", 100)
                oFld = .AddTextField("COMPANYNOTE", "公司/店铺简介", 100)

                MyBase.AddInsertModifyTimeFds()


                ' SyncWithFields refers to these two as BIGICON and SMALLICON, so keep both
                ' spellings in step if either is renamed.
                oFld = .AddImageField("bigicon", "大图标")
                oFld.ShowInGrid = False
                oFld = .AddImageField("smallicon", "小图标")
                oFld.ShowInGrid = False
            End With
        End Sub

        Public Overloads Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean

        End Function
        ''' <summary>
        ''' Hands the base class a record tied to this table, so generic record handling gets the
        ''' company-specific members.
        ''' </summary>
        Protected Overloads Overrides Function OnNewRecord() As TRecordBase
            Return New CCompanyInfoRecord(Me)
        End Function

        ''' <summary>
        ''' Each public member matches one field, and the empty or zero defaults are what a new
        ''' record holds before syncing.
        ''' </summary>
        Public Class CCompanyInfoRecord
            Inherits TVIPCardRecord
            Public CompanyID As Integer = 0
            Public CompanyName As String = ""
            Public PhoneNo As String = ""
            Public AdressLine1 As String = ""
            Public AdressLine2 As String = ""
            Public AdressLine3 As String = ""
            Public EmailAddress As String = ""
            Public WWWAddress As String = ""
            Public CompanyNote As String = ""
            Public SmallIcon As Image = Nothing
            Public BigIcon As Image = Nothing
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub

            Public Sub New(ByVal oTable As TTableBase, ByVal nCompanyID As Integer)
                MyBase.New(oTable)
                ' The ID is assigned before GetDetail, so it is in place when loading runs. It is
                ' assigned again afterwards, so the record keeps the requested ID whatever
                ' GetDetail leaves behind.
                Me.CompanyID = nCompanyID
                GetDetail()
                Me.CompanyID = nCompanyID
            End Sub
            ''' <summary>
            ''' True copies the members into the table's fields and False copies the field values
            ''' back into the members. The base part is synced first in both directions.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)

                With Table.Fields
                    If bRecordToField Then
                        .Item("COMPANYID").Value = CompanyID
                        .Item("COMPANYNAME").Value = CompanyName
                        .Item("PHONENO").Value = PhoneNo
                        .Item("ADRESSLINE1").Value = AdressLine1
                        .Item("ADRESSLINE2").Value = AdressLine2
                        .Item("ADRESSLINE3").Value = AdressLine3
                        .Item("COMPANYNOTE").Value = CompanyNote
                        .Item("EMAILADDRESS").Value = EmailAddress
                        .Item("WWWADDRESS").Value = WWWAddress
                        .Item("BIGICON").Value = BigIcon
                        .Item("SMALLICON").Value = SmallIcon
                    Else
                        CompanyID = .Item("COMPANYID").Value
                        CompanyName = .Item("COMPANYNAME").Value
                        PhoneNo = .Item("PHONENO").Value
                        AdressLine1 = .Item("ADRESSLINE1").Value
                        AdressLine2 = .Item("ADRESSLINE2").Value
                        AdressLine3 = .Item("ADRESSLINE3").Value
                        CompanyNote = .Item("COMPANYNOTE").Value
                        EmailAddress = .Item("EMAILADDRESS").Value
                        WWWAddress = .Item("WWWADDRESS").Value
                        BigIcon = .Item("BIGICON").Value
                        SmallIcon = .Item("SMALLICON").Value
                    End If
                End With

            End Sub



            ''' <summary>
            ''' This always returns False, so every company record gives the same answer to the
            ''' base's before-delete check.
            ''' </summary>
            Protected Overrides Function OnBeforeDelete() As Boolean
                Return False
            End Function

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                ' Only a record whose ID is still below 1, such as the default 0, gets a generated
                ' ID. For example, a current maximum of 3 gives 4, and an ID the caller set is
                ' kept.
                If CompanyID < 1 Then
                    CompanyID = Table.GetMaxID("CompanyID") + 1
                End If
            End Sub
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()

            End Sub
        End Class

        Public Overrides Function NewTable() As TTableBase
            ' The new table shares this table's App.
            Return New CCompanyInfoTable(App)
        End Function
    End Class
End Namespace
