''' <summary>
''' Exercises the UPIMDataSet typed data set with xUnit: bounded password rows, null values,
''' removal, row events, cloning, copying and serialization. Each test builds its own set through
''' WithPasswords and reads it back through Passwords, so tests share no state. The serializer tests
''' pass their own serialize and deserialize methods to RoundTripsInBothSchemaModes, which runs the
''' same round trip with and without the schema.
''' </summary>
Public Class UPIMDataSetTests
    ''' <summary>
    ''' Adds one row per argument in argument order, so row indexes and the arrays from Passwords
    ''' follow that order.
    ''' </summary>
    Private Shared Function WithPasswords(ParamArray passwords As String()) As UPIMDataSet
        Dim ds As New UPIMDataSet()
        For Each password In passwords
            ds.mainPassWord.AddmainPassWordRow(password)
        Next
        Return ds
    End Function

    ''' <summary>
    ''' A row whose value is null would throw StrongTypingException here, so callers pass only
    ''' filled sets.
    ''' </summary>
    Private Shared Function Passwords(ds As UPIMDataSet) As String()
        Return ds.mainPassWord.Select(Function(row) row.mainPassWord).ToArray()
    End Function

    Private Shared Sub RoundTripsInBothSchemaModes(serialize As Action(Of Stream, Object), deserialize As Func(Of Stream, Object))
        ' Both modes are run so the result is checked as a UPIMDataSet holding "first" and
        ' "second" whether or not the schema travels with the data.
        For Each mode In {SchemaSerializationMode.IncludeSchema, SchemaSerializationMode.ExcludeSchema}
            Dim ds = WithPasswords("first", "second")
            ds.SchemaSerializationMode = mode
            Dim stream As New MemoryStream()
            serialize(stream, ds)
            ' Serializing leaves the stream at its end, so without rewinding, deserialize would
            ' find nothing to read.
            stream.Position = 0
            Dim result = Assert.IsType(Of UPIMDataSet)(deserialize(stream))
            Assert.Equal({"first", "second"}, Passwords(result))
        Next
    End Sub

    <Fact>
    Public Sub StoresTheMainPassword()
        ' The column's MaxLength is 50, as CopiesTheSetAndTheTable checks. A 50-character value
        ' fits, but a 51-character one throws ArgumentException and the count stays at 2.
        Dim ds = WithPasswords("first")
        Dim row = ds.mainPassWord.NewmainPassWordRow()
        row.mainPassWord = New String("y"c, 50)
        ds.mainPassWord.AddmainPassWordRow(row)

        Assert.Equal(2, ds.mainPassWord.Count)
        Assert.Equal("first", ds.mainPassWord(0).mainPassWord)
        Assert.Equal(New String("y"c, 50), ds.mainPassWord(1).mainPassWord)
        Assert.Throws(Of ArgumentException)(Function() ds.mainPassWord.AddmainPassWordRow(New String("x"c, 51)))
        Assert.Equal(2, ds.mainPassWord.Count)
    End Sub

    <Fact>
    Public Sub AnEmptyPasswordIsNullAndCannotBeRead()
        Dim row = WithPasswords("first").mainPassWord(0)
        ' Once the value is null, the typed property throws StrongTypingException naming the
        ' column instead of returning a value.
        row.SetmainPassWordNull()

        Assert.True(row.IsmainPassWordNull())
        Dim e = Assert.Throws(Of StrongTypingException)(Function() row.mainPassWord)
        Assert.Contains("column 'mainPassWord'", e.Message)
    End Sub

    <Fact>
    Public Sub RemovesOnePassword()
        Dim ds = WithPasswords("first", "second")
        ds.mainPassWord.RemovemainPassWordRow(ds.mainPassWord(0))

        Assert.Equal({"second"}, Passwords(ds))
    End Sub

    <Fact>
    Public Sub TellsOfAddingChangingAndDeleting()
        Dim table = New UPIMDataSet().mainPassWord
        Dim seen As New List(Of (String, UPIMDataSet.mainPassWordRow, DataRowAction))
        ' Each handler records the event name, row and action. The final assertion checks order
        ' and pairing: add, change and delete each raise their before and after events in
        ' sequence, for the same row.
        AddHandler table.mainPassWordRowChanging, Sub(sender, e) seen.Add(("Changing", e.Row, e.Action))
        AddHandler table.mainPassWordRowChanged, Sub(sender, e) seen.Add(("Changed", e.Row, e.Action))
        AddHandler table.mainPassWordRowDeleting, Sub(sender, e) seen.Add(("Deleting", e.Row, e.Action))
        AddHandler table.mainPassWordRowDeleted, Sub(sender, e) seen.Add(("Deleted", e.Row, e.Action))

        Dim row = table.AddmainPassWordRow("first")
        row.mainPassWord = "second"
        row.Delete()

        Assert.Equal({("Changing", row, DataRowAction.Add), ("Changed", row, DataRowAction.Add),
                      ("Changing", row, DataRowAction.Change), ("Changed", row, DataRowAction.Change),
                      ("Deleting", row, DataRowAction.Delete), ("Deleted", row, DataRowAction.Delete)}, seen)
    End Sub

    <Fact>
    Public Sub CopiesTheSetAndTheTable()
        Dim ds = WithPasswords("first")

        ' Clone copies only the schema, so it has no rows but keeps MaxLength 50, while Copy also
        ' carries the rows.
        Dim clone = Assert.IsType(Of UPIMDataSet)(ds.Clone())
        Assert.Same(clone.Tables("mainPassWord"), clone.mainPassWord)
        Assert.Equal(0, clone.mainPassWord.Count)
        Assert.Equal(50, clone.mainPassWord.mainPassWordColumn.MaxLength)
        Assert.Equal({"first"}, Passwords(Assert.IsType(Of UPIMDataSet)(ds.Copy())))
        Dim tableClone = Assert.IsType(Of UPIMDataSet.mainPassWordDataTable)(ds.mainPassWord.Clone())
        Assert.Equal("second", tableClone.AddmainPassWordRow("second").mainPassWord)

        ' The typed property follows the Tables collection, so removing the table makes it return
        ' Nothing.
        ds.Tables.Remove(ds.mainPassWord)
        Assert.Null(ds.mainPassWord)
    End Sub

    <Fact>
    Public Sub WritesAndReadsXml()
        Dim file = Path.GetTempFileName()
        WithPasswords("first", "second").WriteXml(file)
        Dim read As New UPIMDataSet()
        read.ReadXml(file)
        IO.File.Delete(file)
        Assert.Equal({"first", "second"}, Passwords(read))

        Dim serializer As New XmlSerializer(GetType(UPIMDataSet))
        RoundTripsInBothSchemaModes(AddressOf serializer.Serialize, AddressOf serializer.Deserialize)

        Dim schemas As New XmlSchemaSet()
        ' Calling twice with the same set leaves one schema in it.
        Assert.NotNull(UPIMDataSet.GetTypedDataSetSchema(schemas))
        Assert.NotNull(UPIMDataSet.GetTypedDataSetSchema(schemas))
        Assert.Equal(1, schemas.Count)
    End Sub

    <Fact>
    Public Sub SerializesThroughAFormatter()
        Dim formatter As New BinaryFormatter()
        ' The formatter's methods fit the Action and Func shapes the helper takes, so the same
        ' round trip covers binary serialization.
        RoundTripsInBothSchemaModes(AddressOf formatter.Serialize, AddressOf formatter.Deserialize)
    End Sub
End Class
