' Stand-in for WebMlsServer, the listings web server that ElriLin's SOAP clients call and that
' can't be had here. It answers the six .asmx services over HttpListener and does their work on
' SQLite databases and files under a data folder. Start: mono WebMlsServer.exe <port> <data folder>
Public Module Server
    Private DataFolder As String
    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly Xsi As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"
    Private ReadOnly Xsd As XNamespace = "http://www.w3.org/2001/XMLSchema"
    Private ReadOnly S As XNamespace = "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882"
    Private ReadOnly Rs As XNamespace = "urn:schemas-microsoft-com:rowset"
    Private ReadOnly Z As XNamespace = "#RowsetSchema"

    Public Sub Main(ByVal Args() As String)
        Start(CInt(Args(0)), Args(1))
        Console.WriteLine("WebMlsServer listening on http://127.0.0.1:" & Args(0) & "/WebMlsServer/")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Start(ByVal Port As Integer, ByVal Folder As String)
        DataFolder = Folder
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/WebMlsServer/")
        Listener.Start()
        Dim Worker As New Thread(Sub()
                                     Do
                                         Answer(Listener.GetContext())
                                     Loop
                                 End Sub)
        Worker.IsBackground = True
        Worker.Start()
    End Sub

    ' SOAP 1.1, document/literal, wrapped: the first element in soap:Body names the operation and
    ' holds the parameters; the answer holds {Operation}Result, then ErrorText where it has one.
    Private Sub Answer(ByVal Context As HttpListenerContext)
        Dim Service As String = Path.GetFileNameWithoutExtension(Context.Request.Url.AbsolutePath)
        Dim Ns As XNamespace = If(Service = "PhotoInterface", "http://listings.example/", "http://torvavel.com/") & Service
        Dim Body As XElement
        Try
            Dim Request As XElement = XDocument.Load(Context.Request.InputStream).Root.Element(Soap + "Body").Elements().First()
            Dim Operation As String = Request.Name.LocalName
            Dim ErrorText As String = Nothing
            Dim Result As Object = Dispatch(Service & "." & Operation, Request, ErrorText)
            Body = New XElement(Ns + (Operation & "Response"))
            If Result IsNot Nothing Then
                Body.Add(New XElement(Ns + (Operation & "Result"),
                                      If(Service = "BatchListings", New XAttribute(Xsi + "type", "xsd:string"), Nothing),
                                      If(TypeOf Result Is Byte(), Convert.ToBase64String(CType(Result, Byte())), Result)))
            End If
            If ErrorText IsNot Nothing Then Body.Add(New XElement(Ns + "ErrorText", ErrorText))
        Catch ex As Exception
            Body = New XElement(Soap + "Fault", New XElement("faultcode", "soap:Server"), New XElement("faultstring", ex.Message), New XElement("detail"))
            Context.Response.StatusCode = 500
        End Try
        Dim Envelope As New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap),
                                     New XAttribute(XNamespace.Xmlns + "xsi", Xsi), New XAttribute(XNamespace.Xmlns + "xsd", Xsd),
                                     New XElement(Soap + "Body", Body))
        Dim Bytes() As Byte = Encoding.UTF8.GetBytes(Envelope.ToString(SaveOptions.DisableFormatting))
        Context.Response.ContentType = "text/xml; charset=utf-8"
        Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        Context.Response.Close()
    End Sub

    Private Function Dispatch(ByVal Name As String, ByVal Request As XElement, ByRef ErrorText As String) As Object
        Select Case Name
            Case "DbInterface.Execute" : Return Execute(Request, ErrorText)
            Case "DbInterface.UpdateBatch" : Return UpdateBatch(Request, ErrorText)
            Case "BatchListings.Upload" : Return Upload(Request)
            Case "DeleteListing.Execute" : Return DeleteListing(Request, ErrorText)
            Case "DocInterface.Update" : Return DocUpdate(Request, ErrorText)
            Case "MatchMakerInterface.UploadFile"
                File.WriteAllBytes(DataPath("MatchMaker", Parm(Request, "FileName")), Convert.FromBase64String(Parm(Request, "Data")))
            Case "MatchMakerInterface.DownloadFile" : Return DownloadFile(Request, ErrorText)
            Case "MatchMakerInterface.ListProspects" : Return ListProspects(Request)
            Case "MatchMakerInterface.DeleteFile"
                File.Delete(DataPath("MatchMaker", Parm(Request, "CityId"), Parm(Request, "FileName")))
            Case "PhotoInterface.UploadPhotoFile" : UploadPhotoFile(Request)
            Case "PhotoInterface.BatchUpdate" : Return BatchUpdate(Request)
            Case Else : Throw New InvalidOperationException("No operation " & Name)
        End Select
        Return Nothing
    End Function

    Private Function Parm(ByVal Request As XElement, ByVal Name As String) As String
        Return Request.Element(Request.Name.Namespace + Name)?.Value
    End Function

    ' A path under the data folder, its folder made on first use; \ and / both separate folders.
    Private Function DataPath(ByVal ParamArray Parts() As String) As String
        Dim Full As String = Path.Combine(DataFolder, Path.Combine(Parts).Replace("\"c, "/"c))
        Directory.CreateDirectory(Path.GetDirectoryName(Full))
        Return Full
    End Function

#Region "DbInterface, BatchListings, DeleteListing"

    Private Function OpenDb(ByVal CityId As String, ByVal DbName As String) As SqliteConnection
        Dim Db As New SqliteConnection("Data Source=" & DataPath(CityId, DbName))
        Db.Open()
        Return Db
    End Function

    ' A rowset in the persisted XML form that ADODB's Recordset loads: a z:row a record, null fields left out.
    Private Function Rowset(ByVal Columns As IEnumerable(Of String), ByVal Rows As IEnumerable(Of XElement)) As String
        Return New XElement("xml", New XAttribute(XNamespace.Xmlns + "s", S), New XAttribute(XNamespace.Xmlns + "rs", Rs), New XAttribute(XNamespace.Xmlns + "z", Z),
                            New XElement(S + "Schema", New XAttribute("id", "RowsetSchema"),
                                         New XElement(S + "ElementType", New XAttribute("name", "row"), New XAttribute("content", "eltOnly"),
                                                      Columns.Select(Function(Column) New XElement(S + "AttributeType", New XAttribute("name", Column))))),
                            New XElement(Rs + "data", Rows)).ToString()
    End Function

    Private Function Execute(ByVal Request As XElement, ByRef ErrorText As String) As String
        ErrorText = ""
        Using Db As SqliteConnection = OpenDb(Parm(Request, "CityId"), If(Parm(Request, "DbFile") = "2", "Tax.db", "Listings.db")),
              Command As New SqliteCommand(DecryptString(Parm(Request, "SQLEncrypted")), Db)
            Try
                Using Reader As SqliteDataReader = Command.ExecuteReader()
                    Dim Fields As IEnumerable(Of Integer) = Enumerable.Range(0, Reader.FieldCount)
                    Dim Rows As New List(Of XElement)
                    While Reader.Read()
                        Rows.Add(New XElement(Z + "row", Fields.Where(Function(i) Not Reader.IsDBNull(i)).Select(Function(i) New XAttribute(Reader.GetName(i), Reader(i)))))
                    End While
                    Return Rowset(Fields.Select(AddressOf Reader.GetName).ToList(), Rows)
                End Using
            Catch ex As SqliteException
                ErrorText = ex.Message
                Return Rowset({}, {})
            End Try
        End Using
    End Function

    Private Sub WriteListing(ByVal Db As SqliteConnection, ByVal Row As XElement)
        Dim Fields As List(Of XAttribute) = Row.Attributes().ToList()
        Using Command As New SqliteCommand("INSERT OR REPLACE INTO Listings (" & String.Join(", ", Fields.Select(Function(f) """" & f.Name.LocalName & """")) &
                                           ") VALUES (" & String.Join(", ", Fields.Select(Function(f, i) "@p" & i)) & ")", Db)
            For i As Integer = 0 To Fields.Count - 1
                Command.Parameters.AddWithValue("@p" & i, Fields(i).Value)
            Next
            Command.ExecuteNonQuery()
        End Using
    End Sub

    Private Function UpdateBatch(ByVal Request As XElement, ByRef ErrorText As String) As Integer
        ErrorText = ""
        Using Db As SqliteConnection = OpenDb(Parm(Request, "CityId"), "Listings.db"), Batch As SqliteTransaction = Db.BeginTransaction()
            Try
                Dim Rows As List(Of XElement) = XDocument.Parse(Parm(Request, "rsInput")).Descendants(Z + "row").ToList()
                For Each Row As XElement In Rows
                    WriteListing(Db, Row)
                Next
                Batch.Commit()
                Return Rows.Count
            Catch ex As SqliteException
                ErrorText = ex.Message
                Return 0
            End Try
        End Using
    End Function

    ' Four lines joined by a tab: row numbers, MLS numbers, Added/Updated/Rejected, messages; a value a row, joined by |.
    Private Function Upload(ByVal Request As XElement) As String
        Dim Lines() As List(Of String) = {New List(Of String), New List(Of String), New List(Of String), New List(Of String)}
        Using Db As SqliteConnection = OpenDb(Parm(Request, "CityId"), "Listings.db")
            For Each Row As XElement In XDocument.Parse(Parm(Request, "rsInput")).Descendants(Z + "row")
                Dim MlsNumber As String = Row.Attribute("MlsNumber")?.Value
                Lines(0).Add(CStr(Lines(0).Count + 1))
                Lines(1).Add(MlsNumber)
                Try
                    Dim Found As Boolean
                    Using Command As New SqliteCommand("SELECT COUNT(*) FROM Listings WHERE MlsNumber = @MlsNumber", Db)
                        Command.Parameters.AddWithValue("@MlsNumber", MlsNumber)
                        Found = CLng(Command.ExecuteScalar()) > 0
                    End Using
                    WriteListing(Db, Row)
                    Lines(2).Add(If(Found, "Updated", "Added"))
                    Lines(3).Add("")
                Catch ex As SqliteException
                    Lines(2).Add("Rejected")
                    Lines(3).Add(ex.Message)
                End Try
            Next
        End Using
        Return String.Join(vbTab, Lines.Select(Function(Line) String.Join("|", Line)))
    End Function

    Private Function DeleteListing(ByVal Request As XElement, ByRef ErrorText As String) As Boolean
        ErrorText = ""
        Using Db As SqliteConnection = OpenDb(Parm(Request, "CityId"), "Listings.db"),
              Command As New SqliteCommand("DELETE FROM Listings WHERE MlsNumber = @MlsNumber", Db)
            Command.Parameters.AddWithValue("@MlsNumber", Parm(Request, "MlsNumber"))
            Try
                If Command.ExecuteNonQuery() > 0 Then Return True
                ErrorText = "MLS number " & Parm(Request, "MlsNumber") & " was not found"
            Catch ex As SqliteException
                ErrorText = ex.Message
            End Try
            Return False
        End Using
    End Function

#End Region

#Region "DocInterface, MatchMakerInterface, PhotoInterface"

    ' ParmText is CityId|DocName|Text.
    Private Function DocUpdate(ByVal Request As XElement, ByRef ErrorText As String) As Integer
        ErrorText = ""
        Dim Fields() As String = Parm(Request, "ParmText").Split({"|"c}, 3)
        If Fields.Length < 3 Then
            ErrorText = "ParmText must be CityId|DocName|Text"
            Return 0
        End If
        File.WriteAllText(DataPath(Fields(0), "Docs", Fields(1)), Fields(2))
        Return 1
    End Function

    Private Function DownloadFile(ByVal Request As XElement, ByRef ErrorText As String) As Byte()
        ErrorText = ""
        Dim Target As String = DataPath("MatchMaker", Parm(Request, "FileName"))
        If File.Exists(Target) Then Return File.ReadAllBytes(Target)
        ErrorText = "File " & Parm(Request, "FileName") & " was not found"
        Return Nothing
    End Function

    Private Function ListProspects(ByVal Request As XElement) As String
        Dim Folder As String = Path.Combine(DataFolder, "MatchMaker", Parm(Request, "Data"))
        If Not Directory.Exists(Folder) Then Return ""
        Return String.Join(vbCrLf, Directory.GetFiles(Folder).Select(AddressOf Path.GetFileName).OrderBy(Function(Name) Name, StringComparer.Ordinal))
    End Function

    ' UploadFunction 1 starts the file anew, 0 appends, 3 ends the transfer and gives the file its name.
    Private Sub UploadPhotoFile(ByVal Request As XElement)
        Dim Target As String = DataPath("Photos", Parm(Request, "UploadFileName"))
        Dim Data() As Byte = Convert.FromBase64String(Parm(Request, "Data"))
        Select Case Parm(Request, "UploadFunction")
            Case "1"
                File.WriteAllBytes(Target & ".part", Data)
            Case "0"
                Using Part As New FileStream(Target & ".part", FileMode.Append)
                    Part.Write(Data, 0, Data.Length)
                End Using
            Case "3"
                File.Delete(Target)
                File.Move(Target & ".part", Target)
        End Select
    End Sub

    Private Function BatchUpdate(ByVal Request As XElement) As Integer
        Using Batch As ZipArchive = ZipFile.OpenRead(DataPath("Photos", Parm(Request, "BatchFileName")))
            Dim Photos As List(Of ZipArchiveEntry) = Batch.Entries.Where(Function(Entry) Entry.Name <> "").ToList()
            For Each Photo As ZipArchiveEntry In Photos
                Photo.ExtractToFile(DataPath("Photos", Parm(Request, "CityId"), Parm(Request, "PhotoType"), Photo.Name), True)
            Next
            Return Photos.Count
        End Using
    End Function

#End Region
End Module
