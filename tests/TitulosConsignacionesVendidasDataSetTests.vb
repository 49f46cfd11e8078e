''' <summary>
''' Exercises a typed data set holding one table keyed by a Guid Id. The tests check its columns,
''' both ways of adding rows and lookup by Id. They also cover nulls in optional columns, typed row
''' events, removal and cloning. Round trips go through WriteXml/ReadXml, XmlSerializer and
''' BinaryFormatter. Shared helpers build rows from one fixed timestamp, compare two data sets row
''' by row and turn a value into XML text and back. Each test makes its own data set, so no table
''' state passes between tests.
''' </summary>
Public Class TitulosConsignacionesVendidasDataSetTests

    ''' <summary>
    ''' A fixed timestamp lets expected dates be written as offsets of it, such as Fecha.AddDays(1)
    ''' for FechaAlta.
    ''' </summary>
    Private Shared ReadOnly Fecha As New Date(2026, 3, 1, 10, 30, 0)

    ''' <summary>
    ''' Adds a fully populated row with the given Id. Its CntCn is 5, which the clone test checks
    ''' for, and fresh Guids keep the other keys distinct.
    ''' </summary>
    Private Shared Function AddRow(table As TitulosConsignacionesVendidasDataTable, id As Guid) As TitulosConsignacionesVendidasRow
        Return table.AddTitulosConsignacionesVendidasRow(id, 2, Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid(), Fecha, 5, 2.5F, Fecha.AddDays(1), 7, Guid.NewGuid(), Fecha.AddDays(2), 8, Guid.NewGuid())
    End Function

    ' One row with every value and one with only its Id, the others null.
    Private Shared Function DataSetWithRows() As TitulosConsignacionesVendidasDataSet
        Dim ds As New TitulosConsignacionesVendidasDataSet()
        AddRow(ds.TitulosConsignacionesVendidas, Guid.NewGuid())
        Dim sparse = ds.TitulosConsignacionesVendidas.NewTitulosConsignacionesVendidasRow()
        sparse.Id = Guid.NewGuid()
        ds.TitulosConsignacionesVendidas.AddTitulosConsignacionesVendidasRow(sparse)
        Return ds
    End Function

    ''' <summary>
    ''' Compares the sets position by position, so the copy must keep row order. The sparse row is
    ''' compared too, so its nulls must survive.
    ''' </summary>
    Private Shared Sub AssertSameRows(expected As TitulosConsignacionesVendidasDataSet, actual As TitulosConsignacionesVendidasDataSet)
        Assert.Equal(expected.TitulosConsignacionesVendidas.Count, actual.TitulosConsignacionesVendidas.Count)
        For i = 0 To expected.TitulosConsignacionesVendidas.Count - 1
            Dim row = expected.TitulosConsignacionesVendidas(i), copy = actual.TitulosConsignacionesVendidas(i)
            ' FindById must return the very same row object, which shows the copy's Id index was
            ' rebuilt and not only its row list.
            Assert.Same(copy, actual.TitulosConsignacionesVendidas.FindById(copy.Id))
            ' ItemArray holds DBNull for null columns, so the sparse row matches only if its nulls
            ' came back as nulls.
            Assert.Equal(row.ItemArray, copy.ItemArray)
        Next
    End Sub

    ''' <summary>
    ''' Writes into an in-memory string and reads it back with the same serializer, giving a fresh
    ''' object of the same type.
    ''' </summary>
    Private Shared Function XmlRoundTrip(Of T)(value As T) As T
        Dim serializer As New XmlSerializer(GetType(T))
        Dim text As New StringWriter()
        serializer.Serialize(text, value)
        Return CType(serializer.Deserialize(New StringReader(text.ToString())), T)
    End Function

    <Fact>
    Public Sub RecordsRowsInBothAddFormsAndRefusesARepeatedOrMissingId()
        Dim ds As New TitulosConsignacionesVendidasDataSet()
        Dim table = ds.TitulosConsignacionesVendidas
        Assert.Same(table, ds.Tables("TitulosConsignacionesVendidas"))
        ' Fifteen columns match the fifteen arguments of the full add method.
        Assert.Equal(15, table.Columns.Count)
        Assert.Equal(GetType(Single), table.CntPagColumn.DataType)

        ' Seven distinct Guids, one per Guid column, so a value landing in the wrong column fails
        ' the comparisons below.
        Dim ids = Enumerable.Range(0, 7).Select(Function(i) Guid.NewGuid()).ToArray()
        Dim first = table.AddTitulosConsignacionesVendidasRow(ids(0), 1, ids(1), ids(2), ids(3), ids(4), Fecha, 2, 3.5F, Fecha.AddDays(1), 4, ids(5), Fecha.AddDays(2), 5, ids(6))
        Assert.Equal({ids(0), ids(1), ids(2), ids(3), ids(4), ids(5), ids(6)}, {first.Id, first.ClienteId, first.ProveedorId, first.TituloId, first.ComprobanteId, first.OperadorAltaId, first.OperadorModificacionId})
        ' Traced from the call above: 1 goes to nTipo, 2 to CntCn, 4 to SucursalAltaId and 5 to
        ' SucursalModificacionId.
        Assert.Equal({1, 2, 4, 5}, {first.nTipo, first.CntCn, first.SucursalAltaId, first.SucursalModificacionId})
        Assert.Equal({Fecha, Fecha.AddDays(1), Fecha.AddDays(2)}, {first.Fecha, first.FechaAlta, first.FechaModificacion})
        Assert.Equal(3.5F, first.CntPag)

        Dim second = table.NewTitulosConsignacionesVendidasRow()
        second.Id = Guid.NewGuid()
        second.CntCn = 9
        table.AddTitulosConsignacionesVendidasRow(second)
        Assert.Equal(2, table.Count)
        Assert.Same(second, table(1))
        Assert.Equal(9, table(1).CntCn)
        Dim seen As New List(Of Guid)
        ' Enumerating the table must yield rows in the order they were added.
        For Each row As TitulosConsignacionesVendidasRow In table
            seen.Add(row.Id)
        Next
        Assert.Equal({first.Id, second.Id}, seen)

        ' A second row reusing the first row's Id breaks the unique key.
        Assert.Throws(Of ConstraintException)(Sub() AddRow(table, first.Id))
        ' A new row that never got an Id leaves the key column null, which the table refuses.
        Assert.Throws(Of NoNullAllowedException)(Sub() table.AddTitulosConsignacionesVendidasRow(table.NewTitulosConsignacionesVendidasRow()))
        ' Neither refused add left a row behind.
        Assert.Equal(2, table.Count)
    End Sub

    <Fact>
    Public Sub FindByIdGivesTheRowOrNothing()
        Dim ds = DataSetWithRows()
        Dim row = ds.TitulosConsignacionesVendidas(1)
        Assert.Same(row, ds.TitulosConsignacionesVendidas.FindById(row.Id))
        Assert.Null(ds.TitulosConsignacionesVendidas.FindById(Guid.NewGuid()))
    End Sub

    <Fact>
    Public Sub OptionalValuesAreNullUntilSetAndThrowWhenRead()
        Dim row = DataSetWithRows().TitulosConsignacionesVendidas(1)
        Assert.True(row.IsCntPagNull())
        ' Reading an unset column throws instead of giving a default, so IsCntPagNull is the check
        ' to make first.
        Assert.Throws(Of StrongTypingException)(Function() row.CntPag)
        row.CntPag = 1.5F
        Assert.False(row.IsCntPagNull())
        Assert.Equal(1.5F, row.CntPag)
        row.SetCntPagNull()
        Assert.True(row.IsCntPagNull())
    End Sub

    <Fact>
    Public Sub RaisesTypedEventsWhenARowIsAddedChangedAndDeleted()
        Dim table = New TitulosConsignacionesVendidasDataSet().TitulosConsignacionesVendidas
        Dim seen As New List(Of String)
        Dim rows As New List(Of TitulosConsignacionesVendidasRow)
        ' One recorder serves all four events, so their names and actions land in a single list
        ' and the order across events can be asserted.
        Dim record = Sub(name As String, e As TitulosConsignacionesVendidasRowChangeEvent)
                         seen.Add(name & " " & e.Action.ToString())
                         rows.Add(e.Row)
                     End Sub
        AddHandler table.TitulosConsignacionesVendidasRowChanging, Sub(s, e) record("Changing", e)
        AddHandler table.TitulosConsignacionesVendidasRowChanged, Sub(s, e) record("Changed", e)
        AddHandler table.TitulosConsignacionesVendidasRowDeleting, Sub(s, e) record("Deleting", e)
        AddHandler table.TitulosConsignacionesVendidasRowDeleted, Sub(s, e) record("Deleted", e)

        Dim row = AddRow(table, Guid.NewGuid())
        row.CntCn = 6
        row.Delete()
        ' Adding, changing a column and deleting each raise a before event and then an after
        ' event, all carrying the same row.
        Assert.Equal({"Changing Add", "Changed Add", "Changing Change", "Changed Change", "Deleting Delete", "Deleted Delete"}, seen)
        Assert.All(rows, Sub(r) Assert.Same(row, r))
    End Sub

    <Fact>
    Public Sub RemoveTakesTheRowOutOfTheTable()
        Dim table = DataSetWithRows().TitulosConsignacionesVendidas
        Dim row = table(0)
        Dim id = row.Id
        table.RemoveTitulosConsignacionesVendidasRow(row)
        Assert.Equal(1, table.Count)
        Assert.Null(table.FindById(id))
        ' Removing detaches the row instead of marking it deleted, so it leaves Count and the Id
        ' index at once.
        Assert.Equal(DataRowState.Detached, row.RowState)
    End Sub

    <Fact>
    Public Sub WriteXmlAndReadXmlGiveBackTheSameRows()
        Dim ds = DataSetWithRows()
        Dim text As New StringWriter()
        ' The text carries the schema ahead of the rows. ReadXml then fills the typed table of a
        ' fresh set, which AssertSameRows checks through FindById.
        ds.WriteXml(text, XmlWriteMode.WriteSchema)
        Dim copy As New TitulosConsignacionesVendidasDataSet()
        copy.ReadXml(New StringReader(text.ToString()))
        AssertSameRows(ds, copy)
    End Sub

    <Theory>
    <InlineData(System.Data.SchemaSerializationMode.IncludeSchema)>
    <InlineData(System.Data.SchemaSerializationMode.ExcludeSchema)>
    Public Sub XmlSerializerRoundTripsTheDataSet(mode As System.Data.SchemaSerializationMode)
        Dim ds = DataSetWithRows()
        ' Runs once with the schema inside the serialized form and once without it; both must give
        ' back the same rows.
        ds.SchemaSerializationMode = mode
        AssertSameRows(ds, XmlRoundTrip(ds))
    End Sub

    <Fact>
    Public Sub XmlSerializerRoundTripsAStandAloneTable()
        Dim table As New TitulosConsignacionesVendidasDataTable()
        Dim row = AddRow(table, Guid.NewGuid())
        ' A table made without a data set serializes on its own and keeps a working Id lookup.
        Dim copy = XmlRoundTrip(table)
        Assert.Equal(row.ItemArray, copy.FindById(row.Id).ItemArray)
    End Sub

    <Theory>
    <InlineData(SerializationFormat.Xml, System.Data.SchemaSerializationMode.IncludeSchema)>
    <InlineData(SerializationFormat.Xml, System.Data.SchemaSerializationMode.ExcludeSchema)>
    <InlineData(SerializationFormat.Binary, System.Data.SchemaSerializationMode.IncludeSchema)>
    Public Sub BinaryFormatterRoundTripsTheDataSet(format As SerializationFormat, mode As System.Data.SchemaSerializationMode)
        Dim ds = DataSetWithRows()
        ' RemotingFormat selects XML or binary encoding of the rows inside the formatter stream.
        ' Rows and the Id index must come back either way.
        ds.RemotingFormat = format
        ds.SchemaSerializationMode = mode
        Dim formatter As New BinaryFormatter()
        Dim stream As New MemoryStream()
        formatter.Serialize(stream, ds)
        ' Rewinds first, otherwise Deserialize would start reading at the end of what was just
        ' written.
        stream.Position = 0
        AssertSameRows(ds, CType(formatter.Deserialize(stream), TitulosConsignacionesVendidasDataSet))
    End Sub

    <Fact>
    Public Sub CloneGivesTypedCopiesWithTheSchemaAndNoRows()
        Dim ds = DataSetWithRows()
        ds.SchemaSerializationMode = System.Data.SchemaSerializationMode.ExcludeSchema
        Dim copy = CType(ds.Clone(), TitulosConsignacionesVendidasDataSet)
        ' Clone carries the schema serialization mode over to the copy.
        Assert.Equal(System.Data.SchemaSerializationMode.ExcludeSchema, copy.SchemaSerializationMode)
        Assert.Same(copy.Tables(0), copy.TitulosConsignacionesVendidas)
        Assert.Equal(0, copy.TitulosConsignacionesVendidas.Count)
        ' AddRow sets CntCn to 5, so a 5 here shows the cloned table takes typed rows through its
        ' own add method.
        Assert.Equal(5, AddRow(copy.TitulosConsignacionesVendidas, Guid.NewGuid()).CntCn)

        Dim tableCopy = CType(ds.TitulosConsignacionesVendidas.Clone(), TitulosConsignacionesVendidasDataTable)
        Assert.Equal(0, tableCopy.Count)
        Assert.Equal(5, AddRow(tableCopy, Guid.NewGuid()).CntCn)
        ' Cloning copied only the schema; the source still has its two rows.
        Assert.Equal(2, ds.TitulosConsignacionesVendidas.Count)
    End Sub

End Class
