''' <summary>
''' Fills a typed data set with two rows, one from the full-argument add and one built field by
''' field. It then finds the first row by Id and prints the whole set as XML.
''' </summary>
Module Program

    Sub Main()
        Dim ds As New TitulosConsignacionesVendidasDataSet()
        Dim table = ds.TitulosConsignacionesVendidas
        Dim fecha As New Date(2026, 12, 15)

        Dim first = table.AddTitulosConsignacionesVendidasRow(Guid.NewGuid(), 1, Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid(), fecha, 10, 4.0F, fecha, 1, Guid.NewGuid(), fecha, 1, Guid.NewGuid())
        ' Only Id and CntCn get values here, so every other column of this row stays null.
        Dim second = table.NewTitulosConsignacionesVendidasRow()
        second.Id = Guid.NewGuid()
        second.CntCn = 3
        table.AddTitulosConsignacionesVendidasRow(second)

        Dim found = table.FindById(first.Id)
        Console.WriteLine("Found " & found.Id.ToString() & ": CntCn = " & found.CntCn)

        ds.WriteXml(Console.Out)
        Console.WriteLine()
    End Sub

End Module
