' Tracks one number and prints every table of the answer: URL LICENSE USERID PASSWORD TRACKINGNUMBER.
Module Program
    Sub Main(ByVal args() As String)
        ' Arguments are read by position in the order the header comment gives; with fewer than
        ' five, the program stops on an index error before any request is sent.
        Dim tracking As New UpsTracking With {.Url = args(0), .AccessLicenseNumber = args(1), .UserId = args(2), .Password = args(3)}
        Dim response As TrackingResponse = tracking.Track(args(4))
        Show(response.GetTransactionStatusDataTable())
        ' Each shipment table holds a row per shipment.
        For Each shipmentOption As TrackingResponse.ShipmentDataTableOptions In [Enum].GetValues(GetType(TrackingResponse.ShipmentDataTableOptions))
            Show(response.GetShipmentDataTable(shipmentOption))
        Next
        ' Package tables belong to a shipment, so they are printed once for each shipment,
        ' followed by one activity table for each of its packages.
        For Each shipment As Shipment In response.Shipments
            For Each packageOption As Shipment.PackageDataTableOptions In [Enum].GetValues(GetType(Shipment.PackageDataTableOptions))
                Show(shipment.GetPackageDataTable(packageOption))
            Next
            For Each package As Package In shipment.Packages
                Show(package.GetTrackingDetailDataTable())
            Next
        Next
    End Sub

    Private Sub Show(ByVal table As DataTable)
        Console.WriteLine(table.TableName)
        For Each row As DataRow In table.Rows
            For Each column As DataColumn In table.Columns
                ' Each column of a row goes on its own line, and the blank line printed after the
                ' row separates it from the next.
                Console.WriteLine("  " & column.ColumnName & ": " & row(column).ToString)
            Next
            Console.WriteLine()
        Next
    End Sub
End Module
