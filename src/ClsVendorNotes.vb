''' <summary>
''' Reads, adds and deletes a vendor's notes and lists vendors whose balance is nonzero. Each method
''' runs one parameterized statement through GetTable or Execute and returns text.
''' </summary>
Public Class ClsVendorNotes

    Public Shared Function GetAllVendorsWithBalance() As String
        Return ToText(GetTable("SELECT Vendor_ID, FirstName, LastName, CompanyName, Balance FROM Vendors WHERE Balance <> 0 ORDER BY Vendor_ID"))
    End Function

    Public Shared Function GetVendorNotes(Vendor_ID As String) As String
        Return ToText(GetTable("SELECT Seq_ID, NoteDate, UserName, Notes FROM VendorNotes WHERE Vendor_ID = @p0 ORDER BY Seq_ID", CInt(Vendor_ID)))
    End Function

    Public Shared Function InsertVendorNotes(Vendor_ID As String, VendorNotes As String, UserName As String) As String
        Execute("INSERT INTO VendorNotes (Vendor_ID, Notes, UserName, NoteDate) VALUES (@p0, @p1, @p2, @p3)", CInt(Vendor_ID), VendorNotes, UserName, Now)
        ' Returns "1" without checking the affected-row count, unlike DeleteVendorNotes.
        Return "1"
    End Function

    Public Shared Function DeleteVendorNotes(Seq_ID As String) As String
        ' Yields "0" when no note has that Seq_ID, so repeating a delete returns "0".
        Return If(Execute("DELETE FROM VendorNotes WHERE Seq_ID = @p0", CInt(Seq_ID)) > 0, "1", "0")
    End Function

End Class
