''' <summary>
''' Tests a typed DataSet, DataLogSet, whose table DataTable1 holds readings of seven columns: five
''' Integer date and time parts, then two Single values. Shared helpers fill a table with two fixed
''' rows, check those rows against expected ItemArray values, and round-trip objects through
''' XmlSerializer or BinaryFormatter. Each Fact builds its own fresh set, so the tests share no
''' state. The tests cover typed row access, null handling, row events, serialization under each
''' schema mode, copy and clone, schema registration and table removal.
''' </summary>
Public Class DataLogSetTests

    ''' <summary>
    ''' Column suffixes in table order; the null test builds generated member names from them, such
    ''' as Set&lt;name&gt;Null and Is&lt;name&gt;Null.
    ''' </summary>
    Private Shared ReadOnly Names As String() = {"YearData", "MonthData", "DayData", "HourData", "MinData", "TempData", "HrData"}

    ''' <summary>
    ''' Generic so the caller gets back the same table with its own type, ready to pass on to a
    ''' round trip or an assertion; the second row has a negative temperature.
    ''' </summary>
    Private Shared Function Fill(Of T As DataLogSet.DataTable1DataTable)(ByVal table As T) As T
        table.AddDataTable1Row(2026, 12, 15, 9, 30, 21.5F, 45.25F)
        table.AddDataTable1Row(2026, 12, 15, 10, 0, -3.75F, 60.0F)
        Return table
    End Function

    Private Shared Function Filled() As DataLogSet
        Dim ds As New DataLogSet()
        Fill(ds.DataTable1)
        Return ds
    End Function

    Private Shared Sub AssertReadings(ByVal table As DataLogSet.DataTable1DataTable)
        Assert.Equal(2, table.Count)
        ' ItemArray follows column order; exact Single comparison holds because 21.5, 45.25, -3.75
        ' and 60.0 are all exactly representable in binary.
        Assert.Equal(New Object() {2026, 12, 15, 9, 30, 21.5F, 45.25F}, table(0).ItemArray)
        Assert.Equal(New Object() {2026, 12, 15, 10, 0, -3.75F, 60.0F}, table(1).ItemArray)
        ' Checks a typed property on its own, so a column bound to the wrong accessor fails even
        ' when ItemArray matches.
        Assert.Equal(-3.75F, table(1).TempData)
    End Sub

    Private Shared Function XmlRoundTrip(Of T)(ByVal value As T) As T
        Dim serializer As New XmlSerializer(GetType(T))
        Dim text As New StringWriter()
        serializer.Serialize(text, value)
        Return CType(serializer.Deserialize(New StringReader(text.ToString())), T)
    End Function

    Private Shared Function BinaryRoundTrip(Of T)(ByVal value As T) As T
        Dim formatter As New BinaryFormatter()
        Dim stream As New MemoryStream()
        formatter.Serialize(stream, value)
        ' Rewinds the stream; otherwise Deserialize would start reading at the end of the written
        ' data.
        stream.Position = 0
        Return CType(formatter.Deserialize(stream), T)
    End Function

    <Fact>
    Public Sub LogsReadings()
        Dim table = Filled().DataTable1
        Dim first = table(0)
        Assert.Equal({2026, 12, 15, 9, 30}, {first.YearData, first.MonthData, first.DayData, first.HourData, first.MinData})
        Assert.Equal({21.5F, 45.25F}, {first.TempData, first.HrData})

        ' The new row is detached until AddDataTable1Row attaches it, which is why Count then goes
        ' from 2 to 3.
        Dim row = table.NewDataTable1Row()
        row.YearData = 2027 : row.MonthData = 1 : row.DayData = 2 : row.HourData = 3 : row.MinData = 4
        row.TempData = 5.5F : row.HrData = 66.5F
        table.AddDataTable1Row(row)
        Assert.Equal(3, table.Count)
        Assert.Equal(New Object() {2027, 1, 2, 3, 4, 5.5F, 66.5F}, table(2).ItemArray)

        ' Removing row 0 shifts the others down, so the added row moves from index 2 to index 1.
        table.RemoveDataTable1Row(first)
        Assert.Equal(2, table.Count)
        Assert.Same(row, table(1))
    End Sub

    <Fact>
    Public Sub MissingValuesAreNullAndNameTheirColumn()
        Dim table = New DataLogSet().DataTable1
        For Each name In Names
            Dim row = table.AddDataTable1Row(2026, 12, 15, 9, 30, 21.5F, 45.25F)
            ' Calls the generated method by its built name, for example SetTempDataNull. Each row
            ' nulls one column, and the inner loop checks that only the matching IsXNull returns
            ' True.
            CallByName(row, "Set" & name & "Null", CallType.Method)
            For Each other In Names
                Assert.Equal(other = name, CBool(CallByName(row, "Is" & other & "Null", CallType.Method)))
            Next
            ' Reading a null column through its typed property must throw, and the message must
            ' quote the column name.
            Dim e = Assert.Throws(Of StrongTypingException)(Function() CallByName(row, name, CallType.Get))
            Assert.Contains("'" & name & "'", e.Message)
        Next
    End Sub

    <Fact>
    Public Sub RaisesTypedRowEvents()
        Dim table = New DataLogSet().DataTable1
        Dim seen As New List(Of String)
        Dim rows As New List(Of DataLogSet.DataTable1Row)
        Dim record = Sub(name As String, e As DataLogSet.DataTable1RowChangeEvent)
                         seen.Add(name & " " & e.Action.ToString())
                         rows.Add(e.Row)
                     End Sub
        ' All four events go to one recorder, so their order across events can be asserted.
        AddHandler table.DataTable1RowChanging, Sub(s, e) record("Changing", e)
        AddHandler table.DataTable1RowChanged, Sub(s, e) record("Changed", e)
        AddHandler table.DataTable1RowDeleting, Sub(s, e) record("Deleting", e)
        AddHandler table.DataTable1RowDeleted, Sub(s, e) record("Deleted", e)

        Dim row = table.AddDataTable1Row(2026, 12, 15, 9, 30, 21.5F, 45.25F)
        table.RemoveDataTable1Row(row)
        ' An add raises Changing then Changed with Add, and a remove raises Deleting then Deleted
        ' with Delete; each event carries the same row.
        Assert.Equal({"Changing Add", "Changed Add", "Deleting Delete", "Deleted Delete"}, seen)
        Assert.All(rows, Sub(r) Assert.Same(row, r))
    End Sub

    <Fact>
    Public Sub RoundTripsThroughXml()
        Dim xml As New StringWriter()
        Filled().WriteXml(xml, XmlWriteMode.WriteSchema)
        Dim back As New DataLogSet()
        back.ReadXml(New StringReader(xml.ToString()))
        AssertReadings(back.DataTable1)

        ' Both schema serialization modes must restore the same two rows.
        For Each mode In {SchemaSerializationMode.IncludeSchema, SchemaSerializationMode.ExcludeSchema}
            Dim ds = Filled()
            ds.SchemaSerializationMode = mode
            AssertReadings(XmlRoundTrip(ds).DataTable1)
        Next
        ' A standalone table outside any set must round-trip too.
        AssertReadings(XmlRoundTrip(Fill(New DataLogSet.DataTable1DataTable())))
    End Sub

    <Fact>
    Public Sub RoundTripsThroughBinaryFormatter()
        For Each mode In {SchemaSerializationMode.IncludeSchema, SchemaSerializationMode.ExcludeSchema}
            For Each remoting In {SerializationFormat.Xml, SerializationFormat.Binary}
                Dim ds = Filled()
                ds.SchemaSerializationMode = mode
                ds.RemotingFormat = remoting
                AssertReadings(BinaryRoundTrip(ds).DataTable1)
            Next
        Next
        AssertReadings(BinaryRoundTrip(Fill(New DataLogSet.DataTable1DataTable())))
    End Sub

    <Fact>
    Public Sub CopyKeepsReadingsAndCloneIsEmpty()
        Dim ds = Filled()
        ds.SchemaSerializationMode = SchemaSerializationMode.ExcludeSchema
        ' Copy keeps the data and the ExcludeSchema mode, while Clone keeps only the structure and
        ' returns an empty table that still accepts Fill.
        Dim copy = CType(ds.Copy(), DataLogSet)
        AssertReadings(copy.DataTable1)
        Assert.Equal(SchemaSerializationMode.ExcludeSchema, copy.SchemaSerializationMode)

        Dim clone = CType(ds.DataTable1.Clone(), DataLogSet.DataTable1DataTable)
        Assert.Equal(0, clone.Count)
        AssertReadings(Fill(clone))
    End Sub

    <Fact>
    Public Sub TypedSchemaIsAddedOnce()
        Dim xs As New XmlSchemaSet()
        ' Calling it twice and then calling the table-level method leaves a count of 1, so a
        ' schema already in the set is not added again.
        DataLogSet.GetTypedDataSetSchema(xs)
        DataLogSet.GetTypedDataSetSchema(xs)
        DataLogSet.DataTable1DataTable.GetTypedTableSchema(xs)
        Assert.Equal(1, xs.Count)
    End Sub

    <Fact>
    Public Sub RemovingTheTableClearsTheProperty()
        Dim ds As New DataLogSet()
        ' After the table is removed by name, the typed property must return Nothing.
        ds.Tables.Remove("DataTable1")
        Assert.Null(ds.DataTable1)
    End Sub
End Class
