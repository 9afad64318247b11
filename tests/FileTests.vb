' One test a job of DocInterface, MatchMaker and PhotoInterface, through ElriLin's classes
' against the stand-in WebMlsServer on a free local port.
Public Class FileTests
    Private ReadOnly City As String = Path.GetRandomFileName()

    <Fact>
    Public Sub DocInterfaceUpdateWritesTheDocOrSaysWhatIsShort()
        Dim Doc As New DocInterface With {.WebServerUrl = StandIn.Url}
        Dim ErrorText As String = ""
        Assert.Equal(1, Doc.Update(City & "|rules\terms.txt|a|b", ErrorText))
        Assert.Equal("", ErrorText)
        ' Only two parts are given here, so 0 is returned with a message.
        Assert.Equal(0, Doc.Update(City & "|terms.txt", ErrorText))
        Assert.NotEqual("", ErrorText)
    End Sub

    <Fact>
    Public Sub MatchMakerUploadsListsDownloadsAndDeletes()
        Dim Match As New MatchMaker With {.WebServerUrl = StandIn.Url}
        Match.UploadFile(Nothing, 1)
        Match.UploadFile(New Byte() {1, 2}, 0)
        Match.UploadFile(New Byte() {3}, 0)
        Match.UploadFile(City & "\buyers.txt", 2)
        Match.UploadFile(Nothing, 1)
        Match.UploadFile(New Byte() {9}, 0)
        ' The download below expects only bytes 1, 2 and 3, so the byte 9 sent after the second
        ' start must not reach buyers.txt.
        Match.UploadFile(Nothing, 3)
        Assert.Equal("buyers.txt", Match.ListProspects(City))

        Dim Data As Object = City & "\buyers.txt", DownloadFunction As Integer
        Match.DownloadFile(Data, DownloadFunction)
        ' A download that works sets DownloadFunction to 2. A missing file sets it to 3 and leaves
        ' text naming the file in Data.
        Assert.Equal(2, DownloadFunction)
        Assert.Equal(New Byte() {1, 2, 3}, Data)

        Match.DeleteFile(City, "buyers.txt")
        Data = City & "\buyers.txt"
        Match.DownloadFile(Data, DownloadFunction)
        Assert.Equal(3, DownloadFunction)
        Assert.Contains("buyers.txt", CStr(Data))
        ' The city folder still exists but holds no files, so the list joins to an empty string.
        Assert.Equal("", Match.ListProspects(City))
    End Sub

    <Fact>
    Public Sub PhotoInterfaceUploadsABatchInChunksAndUnpacksIt()
        Dim Zip As New MemoryStream
        Using Archive As New Compression.ZipArchive(Zip, Compression.ZipArchiveMode.Create, True)
            For Each Name As String In {"1001.jpg", "1002.jpg"}
                Using Entry As System.IO.Stream = Archive.CreateEntry(Name).Open()
                    Entry.WriteByte(7)
                End Using
            Next
        End Using
        Dim Bytes() As Byte = Zip.ToArray(), Half As Integer = Bytes.Length \ 2
        Dim Photo As New PhotoInterface With {.WebServerUrl = StandIn.Url}
        Dim Data As Object = City & "\batch.zip"
        Photo.UploadPhotoFile(Data, 1)
        Data = Bytes.Take(Half).ToArray()
        Photo.UploadPhotoFile(Data, 0)
        Data = Bytes.Skip(Half).ToArray()
        Photo.UploadPhotoFile(Data, 0)
        Photo.UploadPhotoFile(Data, 3)
        Photo.UploadPhotoFile(Data, 4)
        ' Both named entries are counted and extracted; entries with an empty name are skipped.
        Assert.Equal(2, Photo.BatchUpdate(City, City & "\batch.zip", 1))
        Assert.Throws(Of Web.Services.Protocols.SoapException)(Function() Photo.BatchUpdate(City, "missing.zip"))
    End Sub
End Class
