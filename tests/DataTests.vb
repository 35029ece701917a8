Imports System.IO
Imports Xunit

''' <summary>
''' Exercises the data helpers against in-memory tables and a temporary file: column creation with
''' typed defaults, key-based reads and writes on a DataSet table, DBNull-safe conversions and XML
''' round trips. Each Boolean helper reports failure through ErrMsg, which the tests read after a
''' False result.
''' </summary>
Public Class DataTests

    <Fact>
    Public Sub AddDataColumn_GeneralAndTypedForms()
        Dim dt As New DataTable
        Dim ErrMsg As String = ""
        ' The default "<auto|100>" gives an Integer auto-increment column, and the row added below
        ' shows that it starts at 100.
        Assert.True(AddDataColumn(dt, "ID", "ID", False, True, "<auto|100>", ErrMsg))
        Assert.Equal(GetType(Integer), dt.Columns("ID").DataType)
        Assert.True(dt.Columns("ID").AutoIncrement)
        Assert.True(AddDataColumn(dt, "Rate", "Rate", True, False, 2.5, ErrMsg))
        Assert.Equal(GetType(Double), dt.Columns("Rate").DataType)
        ' This overload takes no second name, and the column type comes from the default value: 7
        ' gives Integer here, as 2.5 gave Double above.
        Assert.True(AddDataColumn(dt, "Count", True, False, 7, ErrMsg))
        Assert.Equal(GetType(Integer), dt.Columns("Count").DataType)
        Assert.Equal(7, dt.Columns("Count").DefaultValue)
        ' A new row takes the column defaults: ID gets 100 and Rate gets 2.5.
        dt.Rows.Add(dt.NewRow)
        Assert.Equal(100, dt.Rows(0)("ID"))
        Assert.Equal(2.5, dt.Rows(0)("Rate"))

        ' A Nothing default is rejected with a message.
        Assert.False(AddDataColumn(dt, "Empty", "Empty", True, False, Nothing, ErrMsg))
        Assert.NotEqual("", ErrMsg)
        ' ErrMsg is cleared so that the next check proves the duplicate-name failure sets its own
        ' message.
        ErrMsg = ""
        Assert.False(AddDataColumn(dt, "Rate", "Rate", True, False, 1.0, ErrMsg))
        Assert.NotEqual("", ErrMsg)
    End Sub

    <Fact>
    Public Sub DataSetValue_AddsUpdatesReadsAndDefaults()
        Dim ds As New DataSet
        ds.Tables.Add("Settings")
        ds.Tables(0).Columns.Add("Key", GetType(String))
        ds.Tables(0).Columns.Add("Value", GetType(String))
        ds.Tables(0).Columns.Add("Number", GetType(Integer))
        Dim value As String = Nothing
        Dim ErrMsg As String = ""

        ' The first call adds a row for the key and the second updates that same row, which is why
        ' the count stays 1. The apostrophe checks that a quote in the key does not break the
        ' match.
        Assert.True(SetDataSetValue(ds, "Settings", "Key", "O'Brien", "Value", "first", ErrMsg))
        Assert.True(SetDataSetValue(ds, "Settings", "Key", "O'Brien", "Value", "second", ErrMsg))
        Assert.Equal(1, ds.Tables(0).Rows.Count)
        Assert.True(GetDataSetValue(ds, "Settings", "Key", "O'Brien", "Value", value, Nothing, ErrMsg))
        Assert.Equal("second", value)

        ' A missing key with no default fails and sets "Record not found!". Passing a default
        ' turns the same lookup into a success that returns the default.
        Assert.False(GetDataSetValue(ds, "Settings", "Key", "missing", "Value", value, Nothing, ErrMsg))
        Assert.Equal("Record not found!", ErrMsg)
        Assert.True(GetDataSetValue(ds, "Settings", "Key", "missing", "Value", value, "fallback", ErrMsg))
        Assert.Equal("fallback", value)
        ' Number was never set, so it holds DBNull. This is reported as "Value is null!" unless a
        ' default is given.
        Assert.False(GetDataSetValue(ds, "Settings", "Key", "O'Brien", "Number", value, Nothing, ErrMsg))
        Assert.Equal("Value is null!", ErrMsg)
        Assert.True(GetDataSetValue(ds, "Settings", "Key", "O'Brien", "Number", value, "0", ErrMsg))
        Assert.Equal("0", value)

        ' Text that cannot go into an Integer column makes the write fail.
        Assert.False(SetDataSetValue(ds, "Settings", "Key", "O'Brien", "Number", "abc", ErrMsg))
    End Sub

    <Fact>
    Public Sub NullSafeValuesAndNumericTypes()
        ' DBNull becomes a fixed date, 0.0 or an empty string. A real value passes through
        ' unchanged.
        Assert.Equal(#1/1/1900#, GetDBdate(DBNull.Value))
        Assert.Equal(#3/4/2020#, GetDBdate(#3/4/2020#))
        Assert.Equal(0.0, GetDBdouble(DBNull.Value))
        Assert.Equal(1.5, GetDBdouble(1.5))
        Assert.Equal("", GetDBstring(DBNull.Value))
        Assert.Equal("x", GetDBstring("x"))
        ' NoNull gives the type's empty value for DBNull unless a third argument supplies one. A
        ' non-null value ignores that default.
        Assert.Equal("", NoNull(DBNull.Value, GetType(String)))
        Assert.Equal(0, NoNull(DBNull.Value, GetType(Integer)))
        Assert.Equal("d", NoNull(DBNull.Value, GetType(String), "d"))
        Assert.Equal(5, NoNull(5, GetType(Integer), 9))
        ' Date counts as not numeric, alongside String.
        Assert.False(IsNumericType(GetType(String)))
        Assert.False(IsNumericType(GetType(Date)))
        Assert.True(IsNumericType(GetType(Integer)))
    End Sub

    <Fact>
    Public Sub XmlData_SavesLoadsAndReportsMissingFile()
        Dim ds As New DataSet("Data")
        ds.Tables.Add("Counts")
        ds.Tables(0).Columns.Add("N", GetType(Integer))
        ds.Tables(0).Rows.Add(42)
        ' A new GUID name keeps runs from sharing or overwriting one file.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        Dim TableNames() As String = Nothing
        Dim ErrMsg As String = ""
        Try
            Assert.True(SaveXMLdata(file, ds, ErrMsg))
            Dim loaded As DataSet = Nothing
            ' TableNames comes back filled with the loaded tables' names.
            Assert.True(LoadXMLdata(file, loaded, TableNames, ErrMsg))
            Assert.Equal({"Counts"}, TableNames)
            ' The Integer column type survives the round trip, not just the text of the value.
            Assert.Equal(GetType(Integer), loaded.Tables("Counts").Columns("N").DataType)
            Assert.Equal(42, loaded.Tables("Counts").Rows(0)("N"))
        Finally
            IO.File.Delete(file)
        End Try

        ' Once the file is deleted, loading fails and the message names the file.
        Assert.False(LoadXMLdata(file, ds, TableNames, ErrMsg))
        Assert.Contains(file, ErrMsg)

        ' With no schema given, the Items element becomes a table and Name becomes its column.
        Assert.True(LoadXMLstring("<Data><Items><Name>a</Name></Items></Data>", ds, TableNames, ErrMsg))
        Assert.Equal({"Items"}, TableNames)
        Assert.Equal("a", ds.Tables("Items").Rows(0)("Name"))
    End Sub

End Class
