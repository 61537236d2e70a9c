' Describes the VIP_SC07H100 table, whose rows hold a transaction type and date, order number,
' product, quantity, prices, cost type, warehouse, account codes and GL reference fields. The
' constructor registers every column, and OnNewRecord supplies CTransactRecord objects for the
' base table to fill. Each record's SyncWithFields moves values between its typed members and the
' table's field list in whichever direction the caller asks. NewTable lets the base create a fresh
' table bound to the same application.
Imports System.Windows.Forms

Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Imports VIPCardLibrary.Bases

Namespace Sales
	Public Class CTransactTable
		Inherits TVIPCardTable

		''' <summary>
		''' The enum is stored as a Byte. Its values are 0, 1, 2, 4 and 5, so 3 is not a member.
		''' </summary>
		Public enum lbeTracsactType as byte
			ProductSellOut = 0
			ProductIncome = 1
			AdjustItem = 2
			TranWareHouse = 4
			AutoGenerate = 5
		End Enum

		Public Sub New(oApp As TCommonApplicationLib)
			MyBase.New(oApp, "VIP_SC07H100")
			'===========================================
			Fields.AddNumericField("UNITID", "单位编号").isPrimaryKey = True
			' The type column is an integer field, while the record keeps it in a Short.
			Fields.AddNumericField("FNTRANSACTTYPE", "交易类型", MyNumericDataType.ndIsInteger, 0, 0)
			Fields.AddDateTimeField("FNTRANSACTDATE", "交易日期", False)
			' Text columns here are 10 characters long, including the product ID.
			Fields.AddTextField("FNORDERNUMBER", "订单号", 10)
			Fields.AddTextField("ProductID", "产品编号", 10)
			Fields.AddNumericField("FNQTY", "产品数量", MyNumericDataType.ndIsfloat, 0, 0)
			Fields.AddNumericField("FNTRANSFPRICE1", "交易价格1", MyNumericDataType.ndIsfloat, 0, 0)
			Fields.AddTextField("FNREFERENCE", "FNReference", 10)
			Fields.AddNumericField("FNCOSTTYPE", "成本类型", MyNumericDataType.ndIsInteger, 0, 0)
			Fields.AddNumericField("FNWAREHOUSENO", "仓存号", MyNumericDataType.ndIsInteger, 0, 0)
			Fields.AddNumericField("FNACCOUNTCODE", "FNAccountCode", MyNumericDataType.ndIsInteger, 0, 0)
			Fields.AddTextField("FNACCCODSTRING", "FNAcccodString", 10)
			Fields.AddNumericField("FNSELLINGPRICE", "销售价", MyNumericDataType.ndIsfloat, 0, 0)
			Fields.AddNumericField("FNTRANSFPRICE2", "交易价格2", MyNumericDataType.ndIsfloat, 0, 0)
			Fields.AddDateTimeField("FNGLTRANSADATE", "FNGlTransaDate", False)
			Fields.AddTextField("FNGLTRANSACTNO", "FNGlTransActNo", 10)
			'-------------------------------------------
			Me.AddInsertModifyTimeFds()
		End Sub

		''' <summary>
		''' The body is empty, so the function returns the default False.
		''' </summary>
		Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
		End Function

		''' <summary>
		''' Each member mirrors one column; UNITID is not among them.
		''' </summary>
		Class CTransactRecord
			Inherits TVIPCardRecord
			Public FNTransactType As Short = 0
			''' <summary>
			''' Both date members default to the moment the record object is created, until a sync
			''' overwrites them.
			''' </summary>
			Public FNTransactDate As DateTime = now()
			Public FNOrderNumber As String = ""
			Public Productid As String = ""
			Public FNQty As Single = 0
			Public FNTransfPrice1 As Single = 0
			Public FNReference As String = ""
			Public FNCostType As Short = 0
			Public FNWareHouseNo As Short = 0
			Public FNAccountCode As Short = 0
			Public FNAcccodString As String = ""
			Public FNSellingPrice As Single = 0
			Public FNTransfPrice2 As Single = 0
			Public FNGlTransaDate As DateTime = now()
			Public FNGlTransactNo As String = ""

			Public Sub New(ByVal oTable As TTableBase)
				MyBase.New(CType(oTable, TVIPCardTable))
			End Sub

			Protected Overrides Function OnBeforeDelete() As Boolean
				' Deletion checks are left entirely to the base record.
				Return MyBase.OnBeforeDelete()
			End Function

			''' <summary>
			''' The base sync runs first. Then fifteen columns are copied: to the fields when
			''' bRecordToField is True, and back into the members otherwise.
			''' </summary>
			Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
				MyBase.SyncWithFields(bRecordToField)
				Dim oFields as TFieldList = Table.Fields
				If bRecordToField Then			'从单位对象中的数据传到字段中/显示时，从数据库中读取的数据在字段中，再写到记录中显示
					'===========================================
					oFields("FNTRANSACTTYPE").Value = FNTransactType
					oFields("FNTRANSACTDATE").Value = FNTransactDate
					oFields("FNORDERNUMBER").Value = FNOrderNumber
					' The product ID travels as text in both directions, to match its text column.
					oFields("ProductID").Value = Productid
					oFields("FNQTY").Value = FNQty
					oFields("FNTRANSFPRICE1").Value = FNTransfPrice1
					oFields("FNREFERENCE").Value = FNReference
					oFields("FNCOSTTYPE").Value = FNCostType
					oFields("FNWAREHOUSENO").Value = FNWareHouseNo
					oFields("FNACCOUNTCODE").Value = FNAccountCode
					oFields("FNACCCODSTRING").Value = FNAcccodString
					oFields("FNSELLINGPRICE").Value = FNSellingPrice
					oFields("FNTRANSFPRICE2").Value = FNTransfPrice2
					oFields("FNGLTRANSADATE").Value = FNGlTransaDate
					oFields("FNGLTRANSACTNO").Value = FNGlTransactNo
					'-------------------------------------------
				Else							'从单位类对象中保存到字段中/读取数据到字段中，再写到记录中显示
					'===========================================
					FNTransactType = oFields("FNTRANSACTTYPE").Value
					FNTransactDate = oFields("FNTRANSACTDATE").Value
					FNOrderNumber = oFields("FNORDERNUMBER").Value
					Productid = oFields("ProductID").Value
					FNQty = oFields("FNQTY").Value
					FNTransfPrice1 = oFields("FNTRANSFPRICE1").Value
					FNReference = oFields("FNREFERENCE").Value
					FNCostType = oFields("FNCOSTTYPE").Value
					FNWareHouseNo = oFields("FNWAREHOUSENO").Value
					FNAccountCode = oFields("FNACCOUNTCODE").Value
					FNAcccodString = oFields("FNACCCODSTRING").Value
					FNSellingPrice = oFields("FNSELLINGPRICE").Value
					FNTransfPrice2 = oFields("FNTRANSFPRICE2").Value
					FNGlTransaDate = oFields("FNGLTRANSADATE").Value
					FNGlTransactNo = oFields("FNGLTRANSACTNO").Value
					'-------------------------------------------
				End If
			End Sub
			Public Overrides Sub GenerateValuesForNewRecord()
				' No extra values are generated for new or modified records beyond what the base
				' does.
				MyBase.GenerateValuesForNewRecord()
			End Sub
			Public Overrides Sub GenerateValuesForModify()
				MyBase.GenerateValuesForModify()
			End Sub

		End Class

		Protected Overrides Function OnNewRecord() As TRecordBase
			' The base table creates its typed records through this factory.
			Return New CTransactRecord(Me)
		End Function
		Public Overrides Function NewTable() As TTableBase
			' The new table shares this instance's application object.
			Return New CTransactTable(Me.App)
		End Function

	End Class

End Namespace
