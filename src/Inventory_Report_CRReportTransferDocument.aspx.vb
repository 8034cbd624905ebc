Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports System.Globalization

Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule

Imports ClsWebInventory
Imports pRoMiSeLanguage
Imports pRoMiSeUtil


Partial Class Inventory_Report_CRReportTransferDocument
    Inherits System.Web.UI.Page

#Region "Define variable"
    ''' <summary>
    ''' Connection helper and connection for the local database. Page_Load opens objCnn, and it
    ''' serves all vendor, shop, staff, department and company lookups in GenerateDataset, whichever
    ''' database the document itself is read from.
    ''' </summary>
    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection

    ''' <summary>
    ''' Second helper and connection pair, opened only when a remote server answers a ping in
    ''' Page_Load. objCnnHQ starts as an unopened connection object, so Page_Unload can call Close
    ''' on it even when no remote link was made.
    ''' </summary>
    Dim objDBHQ As New CDBUtil
    Dim objCnnHQ As New MySqlConnection

    ''' <summary>
    ''' Filled by LoadNewDocument through objInv and then read throughout GenerateDataset, so a
    ''' document must load successfully before any dataset is built.
    ''' </summary>
    Dim docData As Document_Data
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule

    ''' <summary>
    ''' Used for every date format in GenerateDataset, so month names and separators do not change
    ''' with the server's culture settings.
    ''' </summary>
    Dim InvC As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Replaced in Page_Load by the InvenID query value; it selects the local or remote branch and
    ''' is the key for the company profile lookup.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0

    ''' <summary>
    ''' Defaults used when the matching query-string value is missing or not numeric.
    ''' </summary>
    Dim langID As Integer = 1
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    Dim ListLangData As New List(Of Language_Data)

    Dim pms_url As String = ""

    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""

    ''' <summary>
    ''' Both defaults can be overridden by numeric query-string values in Page_Load. Only
    ''' DocumentTypeID values 17 and 1002 trigger the online-mode check.
    ''' </summary>
    Dim DocumentTypeID As Integer = 25
    Dim TranferDocumentTypeID As Integer = 3

    ''' <summary>
    ''' Shared holders that each lookup in GenerateDataset overwrites. shopData and staffData are
    ''' reused for several lookups in a row, so each value is copied into the row before the next
    ''' call.
    ''' </summary>
    Dim venData As Vendor_Data
    Dim staffData As Staff_Data
    Dim companyData As Company_Data
    Dim shopData As Shop_Data
    Dim strResultText As String = ""

    ''' <summary>
    ''' Set in Page_Init from LangID and viewRPT before Page_Load loads the report from it.
    ''' </summary>
    Dim crPath As String
    Dim docHeader As String

    Dim PrinterName As String = ""

#End Region

    ''' <summary>
    ''' Picks the report file before Page_Load runs. LangID 1 gives the -EN files and LangID 2 gives
    ''' the -TH files. viewRPT 1 or 3 uses the transfer layout, and any other viewRPT value uses the
    ''' layout that references a request. If LangID is neither 1 nor 2, crPath is never set.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        If Request.QueryString("LangID") = 1 Then
            If Request.QueryString("viewRPT") = 1 Or Request.QueryString("viewRPT") = 3 Then
                crPath = Server.MapPath("..\Report\CRTransferDocument-EN.rpt")
            Else
                crPath = Server.MapPath("..\Report\CRTransferRefRequestDocument-EN.rpt")
            End If
        ElseIf Request.QueryString("LangID") = 2 Then
            If Request.QueryString("viewRPT") = 1 Or Request.QueryString("viewRPT") = 3 Then
                crPath = Server.MapPath("..\Report\CRTransferDocument-TH.rpt")
            Else
                crPath = Server.MapPath("..\Report\CRTransferRefRequestDocument-TH.rpt")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reads the query-string settings, picks the database that holds the document, loads the
    ''' document, builds the dataset and streams it as a PDF. Any exception in these steps is caught
    ''' at the end, and its HTML-encoded message is written in place of the report.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The local connection is opened first because every later lookup, including the shop
            ' defaults and the IP connection list, runs on it.
            objCnn = objDB.EstablishConnection()

            ' Each parameter overrides its default only when present and numeric. For example,
            ' StaffID=abc leaves staffID at 2.
            If Request.QueryString("LangID") Is Nothing = False And IsNumeric(Request.QueryString("LangID")) = True Then
                langID = CInt(Request.QueryString("LangID"))
            End If
            If Request.QueryString("StaffID") Is Nothing = False And IsNumeric(Request.QueryString("StaffID")) = True Then
                staffID = CInt(Request.QueryString("StaffID"))
            End If
            If Request.QueryString("StaffRoleID") Is Nothing = False And IsNumeric(Request.QueryString("StaffRoleID")) = True Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            End If
            If Request.QueryString("DocumentTypeID") Is Nothing = False And IsNumeric(Request.QueryString("DocumentTypeID")) = True Then
                DocumentTypeID = CInt(Request.QueryString("DocumentTypeID"))
            End If
            If Request.QueryString("TranferDocumentTypeID") Is Nothing = False And IsNumeric(Request.QueryString("TranferDocumentTypeID")) = True Then
                TranferDocumentTypeID = CInt(Request.QueryString("TranferDocumentTypeID"))
            End If

            ' Builds a query-string fragment that carries the current settings. InvenID is passed
            ' through as raw text, not as the parsed InvId.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&TranferDocumentTypeID=" & TranferDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")


            ' This local shadows the strResultText field, so messages from the shop lookup and
            ' document load stay here. GenerateDataset writes its lookup messages to the field
            ' instead.
            Dim strResultText As String = ""
            Dim lstShop As New List(Of Shop_Data)
            Shops.InventoryDefault(objDB, objCnn, staffRoleID, lstShop, strResultText)

            ' A missing or non-numeric InvenID makes CInt throw here, and the outer Catch writes
            ' that message to the page.
            InvId = CInt(Request.QueryString("InvenID"))

            Dim chkShop As Integer = 0
            ' InvenID 1 reads the document from the local database. Any other inventory tries a
            ' remote source first.
            If Request.QueryString("InvenID") = 1 Then
                chkShop = 0
            Else
                chkShop = 1
            End If

            Dim CheckOnlineMode As Integer = 0
            Dim CurrDBName As String = ""
            Dim CurrServer As String = ""

            Dim CheckOpenDB As Boolean
            If chkShop = 1 Then
                ' Fetches the connection entries for key 1. Only the first entry is read, and only
                ' when online mode is on.
                Dim lstIP As List(Of IPConnection_Data) = Shops.GetIPConnection(objDB, objCnn, 1, strResultText)

                ' Only the two document types listed here can switch to online mode. Every other
                ' type uses the server and database named in the application settings.
                If DocumentTypeID = 17 Or DocumentTypeID = 1002 Then
                    CheckOnlineMode = Documents.CheckRequestOnlineMode(objDB, objCnn, DocumentTypeID)
                Else
                    CheckOnlineMode = 0
                End If

                If CheckOnlineMode = 1 Then
                    CurrDBName = lstIP(0).DatabaseName
                    CurrServer = lstIP(0).IPConnection
                Else
                    CurrDBName = ConfigurationSettings.AppSettings("DBName")
                    CurrServer = ConfigurationSettings.AppSettings("DBServer")
                End If

                ' When either the database name or the server is empty, this block is skipped and
                ' no inventory module is built in this branch.
                If CurrDBName <> "" And CurrServer <> "" Then
                    Try

                        ' The ping comes before the connect attempt, so an unreachable host falls
                        ' back to the local connection without waiting on a connect timeout. A
                        ' failed connect is also caught and falls back to local.
                        If Shops.PingHost(CurrServer) Then
                            objCnnHQ = objDBHQ.EstablishConnection(CurrServer, CurrDBName)
                            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDBHQ, objCnnHQ, staffID, InvId, langID)
                            CheckOpenDB = True
                        Else
                            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
                        End If

                    Catch ex As Exception
                        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
                    End Try

                End If
            Else
                objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
                CheckOpenDB = True
            End If

            docData = New Document_Data
            ' The query-string IDs are converted to the Integer parameters. Zeros are passed as
            ' the old shop and document IDs. On failure, the message from the load is shown
            ' instead of a report.
            If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), 0, 0, strResultText) = True Then
                Dim dsData As DataSet = GenerateDataset()

                ' The Using block disposes the report engine object once the export has finished.
                Using rptDoc As New ReportDocument
                    ' The page's own viewer is hidden because the response body becomes the PDF
                    ' stream.
                    CrReport.Visible = False
                    rptDoc.Load(crPath)
                    rptDoc.SetDataSource(dsData)
                    ' With the attachment flag False, the PDF is sent to open in the browser
                    ' rather than download. "Document" is the name it is given.
                    rptDoc.ExportToHttpResponse(ExportFormatType.PortableDocFormat, Response, False, "Document")
                End Using
            Else
                ' The message is HTML-encoded before it is written, so any markup in it displays
                ' as text.
                Response.Write(Server.HtmlEncode(strResultText))
            End If
        Catch ex As Exception
            Response.Write(Server.HtmlEncode(ex.Message))
        End Try
    End Sub

#Region "Load Document"
    ''' <summary>
    ''' Wraps objInv.LoadDocumentDetail, which fills the docData field and the ByRef resultText.
    ''' objInv must already be built by Page_Load before this is called.
    ''' </summary>
    Public Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        If objInv.LoadDocumentDetail(DocID, ShopID, False, oldDocID, oldShopID, docData, resultText) = True Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "GenerateDataset"
    ''' <summary>
    ''' Builds the four tables the loaded report reads: one header row, one row per detail line, one
    ''' summary row and one company row. Keep table names, column names and column types as they
    ''' are, because the report file reads these tables.
    ''' </summary>
    Public Function GenerateDataset() As DataSet
        Dim dsData As New DataSet

        Dim dtDocHeader As New DataTable
        dtDocHeader.Clear()
        dtDocHeader.TableName = "dtDocHeader"
        dtDocHeader.Columns.Add("DocumentTypeName", GetType(String))
        dtDocHeader.Columns.Add("DocumentNumber", GetType(String))
        dtDocHeader.Columns.Add("DocumentRefNumber", GetType(String))
        dtDocHeader.Columns.Add("InvoiceRef", GetType(String))
        dtDocHeader.Columns.Add("DocumentDate", GetType(Date))
        dtDocHeader.Columns.Add("DocumentNote", GetType(String))
        dtDocHeader.Columns.Add("VendorCode", GetType(String))
        dtDocHeader.Columns.Add("VendorName", GetType(String))
        dtDocHeader.Columns.Add("VendorAddress1", GetType(String))
        dtDocHeader.Columns.Add("VendorAddress2", GetType(String))
        dtDocHeader.Columns.Add("VendorCity", GetType(String))
        dtDocHeader.Columns.Add("ProvinceName", GetType(String))
        dtDocHeader.Columns.Add("VendorZipCode", GetType(String))
        dtDocHeader.Columns.Add("VendorTelephone", GetType(String))
        dtDocHeader.Columns.Add("VendorTermOfPayment", GetType(String))
        dtDocHeader.Columns.Add("VendorCreditDay", GetType(String))
        dtDocHeader.Columns.Add("InventoryName", GetType(String))
        dtDocHeader.Columns.Add("ToInventoryName", GetType(String))
        dtDocHeader.Columns.Add("FromInventoryName", GetType(String)) ' TransferDoc Only
        dtDocHeader.Columns.Add("VendorFax", GetType(String))
        dtDocHeader.Columns.Add("DueDate", GetType(String))
        dtDocHeader.Columns.Add("InsertBy", GetType(String))
        dtDocHeader.Columns.Add("UpdateBy", GetType(String))
        dtDocHeader.Columns.Add("ApproveBy", GetType(String))
        dtDocHeader.Columns.Add("CancelBy", GetType(String))
        dtDocHeader.Columns.Add("InsertDate", GetType(String))
        dtDocHeader.Columns.Add("UpdateDate", GetType(String))
        dtDocHeader.Columns.Add("ApproveDate", GetType(String))
        dtDocHeader.Columns.Add("CancelDate", GetType(String))

        Dim dtDocDetail As New DataTable
        dtDocDetail.Clear()
        dtDocDetail.TableName = "dtDocDetail"
        dtDocDetail.Columns.Add("No", GetType(String))
        dtDocDetail.Columns.Add("MaterialCode", GetType(String))
        dtDocDetail.Columns.Add("MaterialName", GetType(String))
        dtDocDetail.Columns.Add("Amount", GetType(Decimal))
        dtDocDetail.Columns.Add("PricePerUnit", GetType(Decimal))
        dtDocDetail.Columns.Add("UnitName", GetType(String))
        dtDocDetail.Columns.Add("MaterialDiscount", GetType(Decimal))
        dtDocDetail.Columns.Add("MaterialVAT", GetType(Decimal))
        dtDocDetail.Columns.Add("MaterialNetPrice", GetType(Decimal))

        Dim dtDocSum As New DataTable
        dtDocSum.Clear()
        dtDocSum.TableName = "dtDocSum"
        dtDocSum.Columns.Add("SubTotal", GetType(Decimal))
        dtDocSum.Columns.Add("Discount", GetType(Decimal))
        dtDocSum.Columns.Add("NetPrice", GetType(Decimal))
        dtDocSum.Columns.Add("TotalVAT", GetType(Decimal))
        dtDocSum.Columns.Add("GrandTotal", GetType(Decimal))

        dtDocSum.Columns.Add("GrandTotalText", GetType(String))

        Dim dtCompanyProfile As New DataTable
        dtCompanyProfile.Clear()
        ' This table name ends in a lowercase "profile", unlike the variable name; the report
        ' reads the table by this exact spelling.
        dtCompanyProfile.TableName = "dtCompanyprofile"
        dtCompanyProfile.Columns.Add("CompanyName", GetType(String))
        dtCompanyProfile.Columns.Add("CompanyAddress", GetType(String))
        dtCompanyProfile.Columns.Add("CompanyTelephone", GetType(String))
        dtCompanyProfile.Columns.Add("CompanyFax", GetType(String))
        dtCompanyProfile.Columns.Add("CompanyTaxId", GetType(String))

        Dim drDocHeader As DataRow
        drDocHeader = dtDocHeader.NewRow

        ' The stored type name is used only when LangID is 2. Every other language gets the fixed
        ' English label.
        If Request.QueryString("LangID") = 2 Then
            drDocHeader("DocumentTypeName") = docData.DocumentTypeName
        Else
            drDocHeader("DocumentTypeName") = "Delivery Order"
        End If

        drDocHeader("DocumentNumber") = docData.DocumentNumber
        drDocHeader("DocumentRefNumber") = docData.DocumentRefNumber
        drDocHeader("InvoiceRef") = docData.InvoiceRef
        drDocHeader("DocumentDate") = docData.DocumentDate

        ' Status 1 appends its display name directly after the note with no space. For example,
        ' note "abc" becomes "abc(Document Status : <name>)". Other statuses show the note
        ' unchanged.
        If docData.DocumentStatus = 1 Then
            drDocHeader("DocumentNote") = docData.DocumentNote & "(Document Status : " & ShowStatusName(docData.DocumentStatus) & ")"
        Else
            drDocHeader("DocumentNote") = docData.DocumentNote
        End If

        ' On success, the whole vendor address is packed into VendorAddress1 and the other address
        ' columns are left blank. Every part is prefixed with two spaces and has its semicolons
        ' turned into spaces. For example, Address1 "12;Main" contributes "  12 Main", so the
        ' result always starts with two spaces.
        If Vendors.VendorInfo(objDB, objCnn, docData.VendorID, 2, venData, strResultText) = True Then
            drDocHeader("VendorCode") = venData.VendorCode
            drDocHeader("VendorName") = venData.VendorName
            Dim address As String = ""
            address = address & "  " & venData.VendorAddress1.Replace(";", " ")
            address = address & "  " & venData.VendorAddress2.Replace(";", " ")
            address = address & "  " & venData.VendorCity.Replace(";", " ")
            address = address & "  " & venData.VendorProvinceName.Replace(";", " ")
            address = address & "  " & venData.VendorZipCode.Replace(";", " ")

            drDocHeader("VendorAddress1") = address
            drDocHeader("VendorAddress2") = ""
            drDocHeader("VendorCity") = ""
            drDocHeader("ProvinceName") = ""
            drDocHeader("VendorZipCode") = ""
            drDocHeader("VendorTelephone") = venData.VendorTelephone
            drDocHeader("VendorFax") = venData.VendorFax
            ' Payment term 1 gets the first fixed label and every other value gets the second.
            If venData.VendorTermOfPayment = 1 Then
                drDocHeader("VendorTermOfPayment") = "เงินสด"
            Else
                drDocHeader("VendorTermOfPayment") = "เครดิต"
            End If
            drDocHeader("VendorCreditDay") = venData.VendorCreditDay
        Else
            drDocHeader("VendorCode") = ""
            drDocHeader("VendorName") = ""
            drDocHeader("VendorAddress1") = ""
            drDocHeader("VendorAddress2") = ""
            drDocHeader("VendorCity") = ""
            drDocHeader("ProvinceName") = ""
            drDocHeader("VendorZipCode") = ""
            drDocHeader("VendorTelephone") = ""
            drDocHeader("VendorFax") = ""

            drDocHeader("VendorTermOfPayment") = ""
            drDocHeader("VendorCreditDay") = ""
        End If

        ' Each inventory column shows the ProductLevelName of the shop found for that ID, or an
        ' empty string when the lookup fails.
        If Shops.ShopInfo(objDB, objCnn, docData.DocumentInventoryID, shopData, strResultText) = True Then
            drDocHeader("InventoryName") = shopData.ProductLevelName
        Else
            drDocHeader("InventoryName") = ""
        End If

        ' For viewRPT 3, the destination name comes from the Department table, matching
        ' departmentcode against the document's InvoiceRef. Appending "" turns a Nothing reference
        ' into an empty string before it is escaped.
        If Request.QueryString("viewRPT") = 3 Then
            'get From DB
            Dim dt As DataTable = objDB.List("SELECT * FROM Department WHERE departmentcode='" & MySqlHelper.EscapeString(docData.InvoiceRef & "") & "'", objCnn)
            ' Only the first matching department is used. No match or a NULL name leaves the
            ' column empty.
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("departmentname")) Then
                    drDocHeader("ToInventoryName") = dt.Rows(0)("departmentname")
                Else
                    drDocHeader("ToInventoryName") = ""
                End If
            Else
                drDocHeader("ToInventoryName") = ""
            End If
        Else
            If Shops.ShopInfo(objDB, objCnn, docData.DocumentToInventoryID, shopData, strResultText) = True Then
                drDocHeader("ToInventoryName") = shopData.ProductLevelName
            Else
                drDocHeader("ToInventoryName") = ""
            End If
        End If

        If Shops.ShopInfo(objDB, objCnn, docData.DocumentFromInventoryID, shopData, strResultText) = True Then
            drDocHeader("FromInventoryName") = shopData.ProductLevelName
        Else
            drDocHeader("FromInventoryName") = ""
        End If

        ' An unset due date equals the default Date value and prints as an empty string. Any other
        ' date prints as a two-digit day, the full month name and a four-digit year.
        If docData.DueDate = Nothing Then
            drDocHeader("DueDate") = ""
        Else
            drDocHeader("DueDate") = docData.DueDate.ToString("dd MMMM yyyy", InvC)
        End If

        'InsertBy
        If Staffs.StaffInfo(objDB, objCnn, docData.InsertStaffID, staffData, strResultText) = True Then
            drDocHeader("InsertBy") = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            drDocHeader("InsertBy") = ""
        End If

        'UpdateBy
        If Staffs.StaffInfo(objDB, objCnn, docData.UpdateStaffID, staffData, strResultText) = True Then
            drDocHeader("UpdateBy") = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            drDocHeader("UpdateBy") = ""
        End If

        'ApproveBy
        If Staffs.StaffInfo(objDB, objCnn, docData.ApproveDocStaffID, staffData, strResultText) = True Then
            drDocHeader("ApproveBy") = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            drDocHeader("ApproveBy") = ""
        End If

        'CancelBy
        If Staffs.StaffInfo(objDB, objCnn, docData.CancelStaffID, staffData, strResultText) = True Then
            drDocHeader("CancelBy") = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            drDocHeader("CancelBy") = ""
        End If
        ' The insert and update times are formatted with no unset check, so a default value prints
        ' as a real timestamp. The approve and cancel dates below print empty when unset.
        drDocHeader("InsertDate") = docData.InsertDate.ToString("d/MM/yyyy HH:mm:ss", InvC)
        drDocHeader("UpdateDate") = docData.UpdateDate.ToString("d/MM/yyyy HH:mm:ss", InvC)

        If docData.ApproveDate = Nothing Then
            drDocHeader("ApproveDate") = ""
        Else
            drDocHeader("ApproveDate") = docData.ApproveDate.ToString("d/MM/yyyy HH:mm:ss", InvC)
        End If


        If docData.CancelDate = Nothing Then
            drDocHeader("CancelDate") = ""
        Else
            drDocHeader("CancelDate") = docData.CancelDate.ToString("d/MM/yyyy HH:mm:ss", InvC)
        End If

        dtDocHeader.Rows.Add(drDocHeader)
        dsData.Tables.Add(dtDocHeader)

        ' Zero detail lines still add the empty table to the dataset, so the report finds every
        ' table it expects.
        If docData.DocDetailList.Count > 0 Then
            For i As Integer = 0 To docData.DocDetailList.Count - 1
                Dim row As DataRow
                row = dtDocDetail.NewRow
                ' Line numbers start at 1 and are stored as text because the No column is a
                ' String.
                row("No") = i + 1
                row("MaterialCode") = docData.DocDetailList(i).MaterialCode
                row("MaterialName") = docData.DocDetailList(i).MaterialName
                row("Amount") = docData.DocDetailList(i).Amount
                row("PricePerUnit") = docData.DocDetailList(i).PricePerUnit
                row("UnitName") = docData.DocDetailList(i).UnitName
                row("MaterialDiscount") = docData.DocDetailList(i).MaterialDiscount
                row("MaterialVAT") = docData.DocDetailList(i).MaterialVAT
                row("MaterialNetPrice") = docData.DocDetailList(i).MaterialNetPrice
                dtDocDetail.Rows.Add(row)
            Next
        End If
        dsData.Tables.Add(dtDocDetail)

        Dim drDocSum As DataRow

        drDocSum = dtDocSum.NewRow
        drDocSum("SubTotal") = docData.DocSummary.SubTotal
        drDocSum("Discount") = docData.DocSummary.Discount
        drDocSum("NetPrice") = docData.DocSummary.NetPrice
        drDocSum("TotalVAT") = docData.DocSummary.TotalVAT
        drDocSum("GrandTotal") = docData.DocSummary.GrandTotal
        ' The grand total is also passed to ConvertMoneyToAlphabet, and its text result goes into
        ' the summary row next to the number.
        drDocSum("GrandTotalText") = pRoMiSeUtil.pRoMiSeUtil.ConvertMoneyToAlphabet(docData.DocSummary.GrandTotal)
        dtDocSum.Rows.Add(drDocSum)

        dsData.Tables.Add(dtDocSum)

        'Company Profile-------------------------------------
        If Company.CompanyInfo(objDB, objCnn, InvId, companyData, strResultText) = True Then
            Dim drCompany As DataRow
            drCompany = dtCompanyProfile.NewRow
            drCompany("CompanyName") = companyData.CompanyName
            drCompany("CompanyAddress") = companyData.CompanyAddress1 & " " & companyData.CompanyAddress2 & " " & companyData.CompanyProvinceName & " " & companyData.CompanyZipCode
            drCompany("CompanyTelephone") = companyData.CompanyTelephone
            drCompany("CompanyFax") = companyData.CompanyFax
            drCompany("CompanyTaxId") = companyData.CompanyTaxID

            dtCompanyProfile.Rows.Add(drCompany)
        Else
            Dim drCompany As DataRow
            drCompany = dtCompanyProfile.NewRow
            drCompany("CompanyName") = ""
            drCompany("CompanyAddress") = ""
            drCompany("CompanyTelephone") = ""
            drCompany("CompanyFax") = ""
            drCompany("CompanyTaxId") = ""
            dtCompanyProfile.Rows.Add(drCompany)
        End If
        dsData.Tables.Add(dtCompanyProfile)

        Return (dsData)
    End Function
#End Region
    ''' <summary>
    ''' Returns the display text for a status ID from the list for the current langID. The scan
    ''' covers the whole list, so if an ID appears more than once, the last match wins. An unknown
    ''' ID, an empty list or any exception during the lookup returns an empty string.
    ''' </summary>
    Public Function ShowStatusName(ByVal statusID As Integer) As String
        Dim StatusName As String = ""
        Try
            Dim sList As List(Of ClsWebInventory.ListItem_Data) = Documents.Status(langID)
            If sList.Count > 0 Then
                For i As Integer = 0 To sList.Count - 1
                    If sList(i).Value = statusID Then
                        StatusName = sList(i).Text
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return StatusName
    End Function

    ''' <summary>
    ''' Closes both connections when the page unloads. objCnnHQ is closed even when only the local
    ''' database was used, because it starts as an unopened connection object.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
        objCnnHQ.Close()
    End Sub

End Class
