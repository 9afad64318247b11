' Makes a Listings table, uploads two listings, selects them and deletes one, through ElriLin's
' classes. Run: mono example/bin/Debug/net48/Example.exe <host:port>
Module Example
    Sub Main(ByVal Args() As String)
        Dim City As String = "c1", ErrorText As String = ""
        ' Args(0) is the host:port of the web server, and the same address goes to all three
        ' clients.
        Dim Db As New DbInterface With {.WebServerUrl = Args(0)}
        ' IF NOT EXISTS lets the example run again against the same city without failing on the
        ' table it made the first time.
        Db.Execute(City, "CREATE TABLE IF NOT EXISTS Listings (MlsNumber INTEGER PRIMARY KEY, Address TEXT NOT NULL)")

        Dim Upload As New ADODB.Stream, Listings As New Recordset
        Upload.Open()
        Upload.WriteText("<xml xmlns:s=""uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882"" xmlns:rs=""urn:schemas-microsoft-com:rowset"" xmlns:z=""#RowsetSchema""><rs:data>" &
                         "<z:row MlsNumber=""1001"" Address=""1 Main St""/><z:row MlsNumber=""1002"" Address=""2 Oak Ave""/></rs:data></xml>")
        ' WriteText leaves the position at the end of the text, so without this rewind
        ' Listings.Open would read nothing.
        Upload.Position = 0
        Listings.Open(Upload)
        Dim Batch As New BatchListings With {.WebServerUrl = Args(0)}
        Dim Result(,) As String = Batch.Upload(Listings, City, "example", 1, 1)
        ' Result is indexed (field, row): field 0 is the row number, 1 the MLS number, 2 the
        ' outcome and 3 the message. UBound(Result, 2) is the last row index.
        For Row As Integer = 0 To UBound(Result, 2)
            Console.WriteLine("Row {0}: MLS {1} {2} {3}", Result(0, Row), Result(1, Row), Result(2, Row), Result(3, Row))
        Next

        Dim Rows As New ADODB.Stream
        Db.Execute(City, "SELECT * FROM Listings").Save(Rows, PersistFormatEnum.adPersistXML)
        Console.WriteLine(Rows.ReadText())

        Dim Delete As New DeleteListing With {.WebServerUrl = Args(0)}
        ' The WriteLine arguments are evaluated left to right, so ErrorText is read only after
        ' Execute has had the chance to fill it.
        Console.WriteLine("Deleted 1001: {0} {1}", Delete.Execute(City, 1001, "example", ErrorText), ErrorText)
    End Sub
End Module
