''' <summary>
''' Lists rentable items and records an item sale as a payment under the quick-daily vendor from
''' Settings.
''' </summary>
Public Class clsQuickOtherItem

    Public Shared Function QOR_ItemsList() As String
        Return ToText(GetTable("SELECT RentalChargeId, Description, Charge FROM RentalCharges ORDER BY RentalChargeId"))
    End Function

    Public Shared Function QOR_ItemSave(UserId As String, VendorName As String, PCName As String, RentalChargeId As String, Quantity As String,
                                        ItemCharge As String, ModeOfPayment As String, ChequeNumber As String, Reference As String) As String
        ' Val turns an empty or non-numeric field into 0 instead of throwing.
        Return clsPayments.SavePayment(QuickDailyVendorId(), VendorName, Val(ItemCharge), ModeOfPayment, ChequeNumber, Reference, Val(RentalChargeId), Val(Quantity), UserId, PCName)
    End Function

End Class
