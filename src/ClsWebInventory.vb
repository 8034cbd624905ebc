Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory
    ''' <summary>
    ''' CDBUtil.Rows fills these fields by column name and drops columns with no matching field.
    ''' </summary>
    Public Class Vendor_Data
        ''' <summary>
        ''' A NULL in any of these columns arrives as "" rather than Nothing.
        ''' </summary>
        Public VendorCode, VendorName, VendorAddress1, VendorAddress2, VendorCity, VendorProvinceName, VendorZipCode, VendorTelephone, VendorFax As String
        ''' <summary>
        ''' A NULL here leaves 0, since Rows hands Nothing to SetValue and an Integer field then
        ''' takes its default.
        ''' </summary>
        Public VendorTermOfPayment, VendorCreditDay As Integer
    End Class

    Public Class Staff_Data
        Public StaffFirstName, StaffLastName As String
    End Class

    Public Class Company_Data
        Public CompanyName, CompanyAddress1, CompanyAddress2, CompanyProvinceName, CompanyZipCode, CompanyTelephone, CompanyFax, CompanyTaxID As String
    End Class

    Public Class Shop_Data
        ''' <summary>
        ''' Of the ProductLevel columns, only the name is kept.
        ''' </summary>
        Public ProductLevelName As String
    End Class

    Public Class IPConnection_Data
        ''' <summary>
        ''' A host and a database name, the two values the two-argument CDBUtil.EstablishConnection
        ''' takes as server and dbName.
        ''' </summary>
        Public IPConnection, DatabaseName As String
    End Class

    Public Class ListItem_Data
        Public Value As Integer
        Public Text As String
    End Class

    Public Class Shops
        'The inventories that the staff role works with
        Public Shared Sub InventoryDefault(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal staffRoleID As Integer, ByVal lstShop As List(Of Shop_Data), ByRef resultText As String)
            ' Appends to the caller's list, so reusing one list repeats rows; a role with no
            ' inventories adds nothing, and resultText is never set.
            lstShop.AddRange(db.Rows(Of Shop_Data)("SELECT p.* FROM ProductLevel p INNER JOIN StaffRoleInventory s ON s.ProductLevelID=p.ProductLevelID WHERE s.StaffRoleID=@p0", conn, staffRoleID))
        End Sub

        Public Shared Function GetIPConnection(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByRef resultText As String) As List(Of IPConnection_Data)
            ' A shop may have several rows, or none, which gives an empty list; resultText stays
            ' as the caller passed it.
            Return db.Rows(Of IPConnection_Data)("SELECT * FROM IPConnection WHERE ShopID=@p0", conn, shopID)
        End Function

        Public Shared Function PingHost(ByVal host As String) As Boolean
            Try
                Return New System.Net.NetworkInformation.Ping().Send(host, 2000).Status = System.Net.NetworkInformation.IPStatus.Success
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Shared Function ShopInfo(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal shopID As Integer, ByRef shopData As Shop_Data, ByRef resultText As String) As Boolean
            ' The shop ID is matched against ProductLevelID; with no row, Find gives False and
            ' "Data not found".
            Return db.Find("SELECT * FROM ProductLevel WHERE ProductLevelID=@p0", conn, shopData, resultText, shopID)
        End Function
    End Class

    Public Class Documents
        '1 when the document type works online, else 0
        Public Shared Function CheckRequestOnlineMode(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal documentTypeID As Integer) As Integer
            ' The row count is 1 only while DocumentTypeID picks a single row; any other type, or
            ' one with OnlineMode not 1, gives 0.
            Return db.List("SELECT * FROM DocumentType WHERE DocumentTypeID=@p0 AND OnlineMode=1", conn, documentTypeID).Rows.Count
        End Function

        'The document statuses: 1 is a working document, saved but not yet approved
        Public Shared Function Status(ByVal langID As Integer) As List(Of ListItem_Data)
            ' Only langID 2 gives the Thai names, any other value English; the array order fixes
            ' the values: 0 cancelled, 1 working, 2 approved.
            Dim names() As String = If(langID = 2, {"ยกเลิก", "กำลังดำเนินการ", "อนุมัติ"}, {"Cancel", "Working", "Approve"})
            Dim sList As New List(Of ListItem_Data)
            For i As Integer = 0 To names.Length - 1
                sList.Add(New ListItem_Data With {.Value = i, .Text = names(i)})
            Next
            Return sList
        End Function
    End Class

    Public Class Vendors
        Public Shared Function VendorInfo(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal vendorID As Integer, ByVal vendorType As Integer, ByRef venData As Vendor_Data, ByRef resultText As String) As Boolean
            ' vendorType plays no part in the query; the VendorID alone picks the row.
            Return db.Find("SELECT * FROM Vendors WHERE VendorID=@p0", conn, venData, resultText, vendorID)
        End Function
    End Class

    Public Class Staffs
        Public Shared Function StaffInfo(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal staffID As Integer, ByRef staffData As Staff_Data, ByRef resultText As String) As Boolean
            Return db.Find("SELECT * FROM Staffs WHERE StaffID=@p0", conn, staffData, resultText, staffID)
        End Function
    End Class

    Public Class Company
        Public Shared Function CompanyInfo(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal inventoryID As Integer, ByRef companyData As Company_Data, ByRef resultText As String) As Boolean
            ' inventoryID is matched against CompanyProfile.ProductLevelID, so the company profile
            ' is looked up per inventory.
            Return db.Find("SELECT * FROM CompanyProfile WHERE ProductLevelID=@p0", conn, companyData, resultText, inventoryID)
        End Function
    End Class
End Namespace
