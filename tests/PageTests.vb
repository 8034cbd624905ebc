Imports System.Net
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports ClsWebInventory
Imports Xunit

'Needs the page served by start.sh; each test puts in its own rows
Public Class PageTests
    ''' <summary>
    ''' Shared across tests; IDs are drawn from a wide range to keep the rows of separate tests and
    ''' runs apart.
    ''' </summary>
    Private Shared ReadOnly rnd As New Random()
    ''' <summary>
    ''' Ends in &amp; so each test appends its own parameters; DocumentShopID=1 matches the shop 1
    ''' rows that NewDocument writes.
    ''' </summary>
    Private Const Url As String = "http://127.0.0.1:8088/Inventory/Report/CRReportTransferDocument.aspx?DocumentShopID=1&"

    Private Shared Function Connect(ByVal db As String) As MySqlConnection
        ' Fixed local credentials, unlike CDBUtil, which reads them from Web.config.
        Dim conn As New MySqlConnection("Server=127.0.0.1;Database=" & db & ";Uid=inventory;Pwd=inventory;CharSet=utf8mb4")
        conn.Open()
        Return conn
    End Function

    Private Shared Sub Exec(ByVal db As String, ByVal sql As String, ByVal ParamArray values() As Object)
        Using conn As MySqlConnection = Connect(db)
            ' Reuses CDBUtil.List so @p0, @p1, ... bind in order; one string may hold several
            ' statements, and the result is discarded.
            Call New CDBUtil().List(sql, conn, values)
        End Using
    End Sub

    'A working document of shop 1 in db, two lines, one with a discount; its vendor, staff, inventory, type, department and company in this shop's database
    Private Shared Function NewDocument(ByVal db As String) As Integer
        ' One number keys the vendor, staff, inventory, type and department rows and the document,
        ' tying them together.
        Dim id As Integer = rnd.Next(1000, 1000000000)
        ' These go to the shop's own database whatever db is; CompanyProfile uses REPLACE because
        ' every test shares its key 1.
        Exec("inventory", "INSERT INTO Vendors VALUES (@p0,@p1,@p2,'Moo 1','9 Rd;Lane','Mueang','Chiang Mai','50000','053111','053222',2,30);" &
             "INSERT INTO Staffs VALUES (@p0,@p3,'Jaidee'); INSERT INTO ProductLevel VALUES (@p0,@p4);" &
             "INSERT INTO DocumentType VALUES (@p0,@p5,0); INSERT INTO Department VALUES (@p6,@p7);" &
             "REPLACE INTO CompanyProfile VALUES (1,@p8,'1 Road','Soi 2','Bangkok','10110','021234567','021234568','TAX123')",
             id, "V" & id, "Vendor" & id, "Staff" & id, "Store" & id, "ใบโอน" & id, "D" & id, "แผนก" & id, "Company" & id)
        ' Lines of 2 x 10.50 with discount 1 and VAT 1.40, and 3 x 100 with VAT 21, give the
        ' totals the English test expects.
        Exec(db, "INSERT INTO Materials VALUES (@p0,'M1','Sugar','kg'),(@p0+1,'M2','Flour','bag');" &
             "INSERT INTO Document VALUES (@p0,1,@p0,@p1,'',@p2,'2026-12-01',NULL,1,'Note',@p0,@p0,@p0,@p0,@p0,@p0,0,0,'2026-12-01 10:00','2026-12-01 10:00',NULL,NULL);" &
             "INSERT INTO DocDetail (DocumentID,ShopID,MaterialID,Amount,PricePerUnit,MaterialDiscount,MaterialVAT) VALUES (@p0,1,@p0,2,10.50,1,1.40),(@p0,1,@p0+1,3,100,0,21)",
             id, "TR" & id, "D" & id)
        Return id
    End Function

    'The page's PDF as text, or Nothing when no PDF comes back
    Private Shared Function PdfText(ByVal query As String) As String
        Dim bytes() As Byte = New WebClient().DownloadData(Url & query)
        ' An error page or any other non-PDF body yields Nothing, so a test can assert that no PDF
        ' came back.
        If Text.Encoding.ASCII.GetString(bytes, 0, 4) <> "%PDF" Then Return Nothing
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(file, bytes)
        ' pdftotext writes the text to standard output when given - as its output file, so it must
        ' be installed and on the path.
        Dim info As New ProcessStartInfo("pdftotext", file & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
        Return Process.Start(info).StandardOutput.ReadToEnd()
    End Function

    Private Shared Sub AssertShows(ByVal text As String, ByVal ParamArray expected() As String)
        ' Fails plainly on a missing PDF before any Contains check.
        Assert.NotNull(text)
        For Each line As String In expected
            Assert.Contains(line, text)
        Next
    End Sub

    <Fact>
    Public Sub EnglishTransferShowsTheWholeDocument()
        Dim id As Integer = NewDocument("inventory")
        ' Expects a fixed English type name, the address joined with spaces (the inserted ';'
        ' included), and 342.40 written in Thai as สามร้อยสี่สิบสองบาทสี่สิบสตางค์.
        AssertShows(PdfText("LangID=1&viewRPT=1&InvenID=1&DocumentID=" & id), "CRTransferDocument-EN.rpt", "DocumentTypeName: Delivery Order",
                    "DocumentNumber: TR" & id, "DocumentNote: Note(Document Status : Working)", "VendorCode: V" & id, "VendorName: Vendor" & id,
                    "9 Rd Lane Mueang Chiang Mai 50000", "VendorTermOfPayment: เครดิต", "VendorCreditDay: 30", "ToInventoryName: Store" & id,
                    "InsertBy: Staff" & id, "InsertDate: 1/12/2026 10:00:00", "MaterialName: Sugar", "MaterialNetPrice: 20.0000",
                    "MaterialName: Flour", "MaterialNetPrice: 300.0000", "SubTotal: 321.0000", "Discount: 1.00", "NetPrice: 320.0000",
                    "TotalVAT: 22.40", "GrandTotal: 342.4000", "GrandTotalText: สามร้อยสี่สิบสองบาทสี่สิบสตางค์", "CompanyName: Company" & id)
    End Sub

    <Fact>
    Public Sub TransferToDepartmentShowsTheDepartmentInBothLanguages()
        Dim id As Integer = NewDocument("inventory")
        ' viewRPT=3 must show the Department row's name as the destination in both languages.
        AssertShows(PdfText("LangID=2&viewRPT=3&InvenID=1&DocumentID=" & id), "CRTransferDocument-TH.rpt", "DocumentTypeName: ใบโอน" & id, "ToInventoryName: แผนก" & id)
        AssertShows(PdfText("LangID=1&viewRPT=3&InvenID=1&DocumentID=" & id), "CRTransferDocument-EN.rpt", "ToInventoryName: แผนก" & id)
    End Sub

    <Fact>
    Public Sub TransferByRequestUsesTheRequestReport()
        Dim id As Integer = NewDocument("inventory")
        AssertShows(PdfText("LangID=1&viewRPT=2&InvenID=1&DocumentID=" & id), "CRTransferRefRequestDocument-EN.rpt", "DocumentNumber: TR" & id)
    End Sub

    <Fact>
    Public Sub BranchDocumentIsReadFromTheOnlineDatabase()
        ' Points shop 1 at inventory_hq on the same host and makes type 17 online, so the page
        ' should read the document from there; REPLACE lets reruns repeat this.
        Exec("inventory", "REPLACE INTO IPConnection VALUES (1,'127.0.0.1','inventory_hq'); REPLACE INTO DocumentType VALUES (17,'Request',1)")
        Dim id As Integer = NewDocument("inventory_hq")
        AssertShows(PdfText("LangID=1&viewRPT=1&InvenID=2&DocumentTypeID=17&DocumentID=" & id), "DocumentNumber: TR" & id, "MaterialName: Flour")
    End Sub

    <Fact>
    Public Sub UnknownDocumentSendsNoPdfButSaysSo()
        ' The document exists only in inventory_hq and no online type is given, so the page finds
        ' nothing; its body should start with Find's resultText.
        Dim query As String = "LangID=1&viewRPT=1&InvenID=1&DocumentID=" & NewDocument("inventory_hq")
        Assert.Null(PdfText(query))
        Assert.StartsWith("Data not found", New WebClient().DownloadString(Url & query))
    End Sub

    <Fact>
    Public Sub CheckRequestOnlineModeFollowsTheType()
        Dim id As Integer = rnd.Next(1000, 1000000000)
        ' Two consecutive type IDs, one with OnlineMode 1 and one with 0.
        Exec("inventory", "INSERT INTO DocumentType VALUES (@p0,'online',1),(@p0+1,'offline',0)", id)
        Using conn As MySqlConnection = Connect("inventory")
            Assert.Equal(1, Documents.CheckRequestOnlineMode(New CDBUtil, conn, id))
            Assert.Equal(0, Documents.CheckRequestOnlineMode(New CDBUtil, conn, id + 1))
        End Using
    End Sub

    ''' <summary>
    ''' The cases cover satang, เอ็ด after ร้อย, the ล้าน group, zero, and digits in both groups.
    ''' </summary>
    <Theory>
    <InlineData(1250.5, "หนึ่งพันสองร้อยห้าสิบบาทห้าสิบสตางค์")>
    <InlineData(21, "ยี่สิบเอ็ดบาทถ้วน")>
    <InlineData(101, "หนึ่งร้อยเอ็ดบาทถ้วน")>
    <InlineData(1000000, "หนึ่งล้านบาทถ้วน")>
    <InlineData(0, "ศูนย์บาทถ้วน")>
    <InlineData(21000021.25, "ยี่สิบเอ็ดล้านยี่สิบเอ็ดบาทยี่สิบห้าสตางค์")>
    Public Sub ConvertMoneyToAlphabetWritesThaiBaht(ByVal amount As Double, ByVal expected As String)
        Assert.Equal(expected, pRoMiSeUtil.pRoMiSeUtil.ConvertMoneyToAlphabet(CDec(amount)))
    End Sub
End Class
