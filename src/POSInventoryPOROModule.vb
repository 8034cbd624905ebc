Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule
    Public Class Document_Data
        Public DocumentTypeName, DocumentNumber, DocumentRefNumber, InvoiceRef, DocumentNote As String
        Public DocumentStatus, VendorID, DocumentInventoryID, DocumentToInventoryID, DocumentFromInventoryID As Integer
        Public InsertStaffID, UpdateStaffID, ApproveDocStaffID, CancelStaffID As Integer
        ''' <summary>
        ''' A NULL date column leaves the field at its default value, since Rows passes Nothing for
        ''' it.
        ''' </summary>
        Public DocumentDate, DueDate, InsertDate, UpdateDate, ApproveDate, CancelDate As Date
        Public DocDetailList As New List(Of DocDetail_Data)
        Public DocSummary As New DocSummary_Data
    End Class

    Public Class DocDetail_Data
        Public MaterialCode, MaterialName, UnitName As String
        Public Amount, PricePerUnit, MaterialDiscount, MaterialVAT, MaterialNetPrice As Decimal
    End Class

    Public Class DocSummary_Data
        Public SubTotal, Discount, NetPrice, TotalVAT, GrandTotal As Decimal
    End Class

    Public Class POSInventoryPOROModule
        Private objDB As CDBUtil
        Private objCnn As MySqlConnection

        ''' <summary>
        ''' Only db and conn are kept; staffID, inventoryID and langID are not stored.
        ''' </summary>
        Public Sub New(ByVal db As CDBUtil, ByVal conn As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            objDB = db
            objCnn = conn
        End Sub

        Public Function LoadDocumentDetail(ByVal documentID As Integer, ByVal shopID As Integer, ByVal fromOldDocument As Boolean, ByVal oldDocumentID As Integer, ByVal oldShopID As Integer, ByRef docData As Document_Data, ByRef resultText As String) As Boolean
            ' Find assigns a fresh Document_Data, dropping any lists or totals in the caller's
            ' object; with no match docData stays as passed.
            If Not objDB.Find("SELECT d.*, t.DocumentTypeName FROM Document d LEFT JOIN DocumentType t ON t.DocumentTypeID=d.DocumentTypeID WHERE d.DocumentID=@p0 AND d.ShopID=@p1", objCnn, docData, resultText, documentID, shopID) Then
                Return False
            End If
            ' MaterialNetPrice is computed below; the LEFT JOIN keeps lines whose material is
            ' missing, with "" for code, name and unit.
            docData.DocDetailList = objDB.Rows(Of DocDetail_Data)("SELECT m.MaterialCode, m.MaterialName, m.UnitName, d.Amount, d.PricePerUnit, d.MaterialDiscount, d.MaterialVAT FROM DocDetail d " &
                "LEFT JOIN Materials m ON m.MaterialID=d.MaterialID WHERE d.DocumentID=@p0 AND d.ShopID=@p1 ORDER BY d.DocDetailID", objCnn, documentID, shopID)
            ' The totals start at zero because DocSummary belongs to the fresh object from Find.
            With docData.DocSummary
                For Each line As DocDetail_Data In docData.DocDetailList
                    ' With lines of 2 x 10.50 less 1 and 3 x 100 less 0, the net prices are 20 and
                    ' 300.
                    line.MaterialNetPrice = line.Amount * line.PricePerUnit - line.MaterialDiscount
                    .SubTotal += line.Amount * line.PricePerUnit
                    .Discount += line.MaterialDiscount
                    .TotalVAT += line.MaterialVAT
                Next
                ' Continuing that example: SubTotal 321, Discount 1, NetPrice 320, TotalVAT 1.40 +
                ' 21 = 22.40 and GrandTotal 342.40; VAT is summed as stored, not derived from the
                ' price.
                .NetPrice = .SubTotal - .Discount
                .GrandTotal = .NetPrice + .TotalVAT
            End With
            Return True
        End Function
    End Class
End Namespace
