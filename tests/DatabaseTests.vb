' One test a job of DbInterface, BatchListings and DeleteListing, through ElriLin's classes
' against the stand-in WebMlsServer on a free local port.
Public Class DatabaseTests
    Private ReadOnly Db As New DbInterface With {.WebServerUrl = StandIn.Url}
    Private ReadOnly City As String = Path.GetRandomFileName()

    ''' <summary>
    ''' Save rewinds the stream to the start, so ReadText gives back the whole rowset XML.
    ''' </summary>
    Private Shared Function Text(ByVal Rows As Recordset) As String
        Dim s As New ADODB.Stream
        Rows.Save(s, PersistFormatEnum.adPersistXML)
        Return s.ReadText()
    End Function

    Private Shared Function Listings(ByVal Rows As String) As Recordset
        Dim s As New ADODB.Stream
        s.Open()
        s.WriteText("<xml xmlns:s=""uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882"" xmlns:rs=""urn:schemas-microsoft-com:rowset"" xmlns:z=""#RowsetSchema""><rs:data>" & Rows & "</rs:data></xml>")
        s.Position = 0
        Dim Result As New Recordset
        Result.Open(s)
        Return Result
    End Function

    Public Sub New()
        ' A plain CREATE TABLE is enough here because each instance's city is new. Price is left
        ' nullable so that a null field can be tested.
        Db.Execute(City, "CREATE TABLE Listings (MlsNumber INTEGER PRIMARY KEY, Address TEXT NOT NULL, Price INTEGER)")
    End Sub

    <Fact>
    Public Sub ExecuteRunsSqlAndAnswersTheRowset()
        Db.Execute(City, "INSERT INTO Listings VALUES (1001, '1 Main St', NULL)")
        Db.Execute(City, "INSERT INTO Listings VALUES (1002, '2 Oak Ave', 250000)")
        Dim ErrorText As String = ""
        Dim Rows As String = Text(Db.Execute(City, "SELECT * FROM Listings ORDER BY MlsNumber", ErrorText:=ErrorText))
        Assert.Equal("", ErrorText)
        Assert.Contains("<s:AttributeType name=""Price"" />", Rows)
        Assert.Contains("<z:row MlsNumber=""1001"" Address=""1 Main St"" />", Rows)
        Assert.Contains("<z:row MlsNumber=""1002"" Address=""2 Oak Ave"" Price=""250000"" />", Rows)
    End Sub

    <Fact>
    Public Sub ExecuteGivesTheSqlErrorInErrorText()
        Dim ErrorText As String = ""
        ' The SQLite error comes back in ErrorText, with an empty rowset instead of a fault.
        Dim Rows As String = Text(Db.Execute(City, "SELECT * FROM NoSuchTable", ErrorText:=ErrorText))
        Assert.Contains("NoSuchTable", ErrorText)
        Assert.DoesNotContain("z:row", Rows)
    End Sub

    <Fact>
    Public Sub UpdateBatchWritesEveryRowOrNone()
        Dim ErrorText As String = ""
        Assert.Equal(2, Db.UpdateBatch(City, ErrorText, Listings("<z:row MlsNumber=""1"" Address=""a""/><z:row MlsNumber=""2"" Address=""b""/>")))
        Assert.Equal(0, Db.UpdateBatch(City, ErrorText, Listings("<z:row MlsNumber=""3"" Address=""c""/><z:row MlsNumber=""4""/>")))
        Assert.Contains("NOT NULL", ErrorText)
        Assert.Contains("MlsNumber=""2""", Text(Db.Execute(City, "SELECT MlsNumber FROM Listings")))
        Assert.DoesNotContain("MlsNumber=""3""", Text(Db.Execute(City, "SELECT MlsNumber FROM Listings")))
    End Sub

    <Fact>
    Public Sub UploadAnswersAddedUpdatedAndRejected()
        Dim Batch As New BatchListings With {.WebServerUrl = StandIn.Url}
        Batch.Upload(Listings("<z:row MlsNumber=""7"" Address=""old""/>"), City, "user", 1, 1)
        ' Listing 7 already exists from the first upload, so it is Updated. Listing 8 lacks
        ' Address and is Rejected, and listing 9 is Added. Row numbers count from 1.
        Dim Result(,) As String = Batch.Upload(Listings("<z:row MlsNumber=""7"" Address=""new""/><z:row MlsNumber=""8""/><z:row MlsNumber=""9"" Address=""c""/>"), City, "user", 1, 1)
        Assert.Equal({"1", "2", "3"}, {Result(0, 0), Result(0, 1), Result(0, 2)})
        Assert.Equal({"7", "8", "9"}, {Result(1, 0), Result(1, 1), Result(1, 2)})
        Assert.Equal({"Updated", "Rejected", "Added"}, {Result(2, 0), Result(2, 1), Result(2, 2)})
        Assert.Equal("", Result(3, 0))
        Assert.Contains("NOT NULL", Result(3, 1))
    End Sub

    <Fact>
    Public Sub DeleteListingRemovesAListingThatIsThere()
        Db.Execute(City, "INSERT INTO Listings VALUES (1001, '1 Main St', NULL)")
        Dim Delete As New DeleteListing With {.WebServerUrl = StandIn.Url}
        Dim ErrorText As String = ""
        Assert.True(Delete.Execute(City, 1001, "user", ErrorText))
        ' The second delete matches no row, so it gives False, and the message names the MLS
        ' number.
        Assert.False(Delete.Execute(City, 1001, "user", ErrorText))
        Assert.Contains("1001", ErrorText)
    End Sub
End Class
