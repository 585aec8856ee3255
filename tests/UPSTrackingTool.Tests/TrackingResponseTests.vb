Imports UPSTrackingTool

Public Class TrackingResponseTests
    <Fact>
    Public Sub NewResponseGivesOneUnsuccessfulStatusRowAndEmptyTablesForUnknownOptions()
        ' The response is never filled by Track, yet it still gives one status row, marked
        ' unsuccessful.
        Dim response As New TrackingResponse
        Dim status As DataTable = response.GetTransactionStatusDataTable()
        Assert.Equal(1, status.Rows.Count)
        Assert.False(CBool(status.Rows(0)("TransactionSuccessful")))
        ' 3 matches no defined option, so each call returns a table without columns.
        Assert.Equal(0, response.GetShipmentDataTable(CType(3, TrackingResponse.ShipmentDataTableOptions)).Columns.Count)
        Assert.Equal(0, New Shipment().GetPackageDataTable(CType(3, Shipment.PackageDataTableOptions)).Columns.Count)
    End Sub
End Class
