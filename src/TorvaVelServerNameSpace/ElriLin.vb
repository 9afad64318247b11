Imports System.Web.Services
Imports System.Xml.Serialization
Imports ADODB
Imports System.IO

Namespace TorvaVelServerNameSpace
    ''' <summary>
    ''' Container for thin web-service clients. Each nested class builds a proxy for one service
    ''' under the WebMlsServer path of the host in its WebServerUrl, forwards the call, and disposes
    ''' the proxy.
    ''' </summary>
    Public Class ElriLin

#Region "Helper classes"

        ''' <summary>
        ''' Selects which database the server queries. dbTax takes the value 2 implicitly, after
        ''' dbListings = 1.
        ''' </summary>
        Private Enum dbFileEnum
            dbListings = 1
            dbTax
        End Enum

#End Region

#Region "Interfaces"
        Public Interface ElriLinDbInterface
            ''' <summary>
            ''' Defaults apply when the caller omits them: the listings database, a static cursor,
            ''' text commands and batch optimistic locking. ErrorText is ByRef so a message can be
            ''' handed back.
            ''' </summary>
            Function Execute(ByVal CityId As String, ByVal SQLCommand As String, Optional ByVal DbFile As Integer = dbFileEnum.dbListings, Optional ByVal CursorType As Integer = CursorTypeEnum.adOpenStatic, Optional ByVal CommandType As Integer = CommandTypeEnum.adCmdText, Optional ByVal LockType As Integer = LockTypeEnum.adLockBatchOptimistic, Optional ByRef ErrorText As String = "") As Recordset
            Function UpdateBatch(ByVal CityId As String, ByRef ErrorText As String, ByVal rsInput As Recordset) As Integer
            Property WebServerUrl() As String
        End Interface
        Public Interface ElriLinBatchListings
            ''' <summary>
            ''' The result is returned as Object; the implementing class fills it with a
            ''' two-dimensional string array.
            ''' </summary>
            Function Upload(ByVal rsInput As Recordset, ByVal CityId As String, ByVal UserId As String, ByVal UserAccessLevel As Integer, ByVal DbVersion As Integer) As Object
            Property WebServerUrl() As String
        End Interface
        Public Interface ElriLinDeleteListing
            Function Execute(ByVal CityId As String, ByVal MlsNumber As Integer, ByVal UserId As String, ByRef ErrorText As String) As Boolean
            Property WebServerUrl() As String
        End Interface
        Public Interface ElriLinDocInterface
            Function Update(ByVal ParmText As String, ByRef ErrorText As String) As Integer
            Property WebServerUrl() As String
        End Interface
        Public Interface ElriLinMatchMaker
            ''' <summary>
            ''' UploadFunction picks the step of a multi-call upload. The implementation defines 0
            ''' to 3.
            ''' </summary>
            Sub UploadFile(ByVal Data As Object, Optional ByVal UploadFunction As Integer = 0)
            Sub DownloadFile(ByRef Data As Object, ByRef DownloadFunction As Integer)
            Function ListProspects(ByVal Data As String) As String
            Sub DeleteFile(ByVal CityId As String, ByVal FileName As String, Optional ByVal DeleteFunction As Integer = 0)
            Property WebServerUrl() As String
        End Interface
        Public Interface ElriLinPhotoInterface
            ''' <summary>
            ''' Data is ByRef and UploadFunction selects the step of a chunked transfer. The
            ''' implementation defines 0 to 4.
            ''' </summary>
            Sub UploadPhotoFile(ByRef Data As Object, Optional ByVal UploadFunction As Integer = 0)
            Function BatchUpdate(ByVal CityId As String, ByVal BatchFileName As String, Optional ByVal PhotoType As Integer = 0) As Integer
            Property WebServerUrl() As String
        End Interface

#End Region

#Region "DbInterface"
        Public Class DbInterface
            Implements ElriLinDbInterface
            ''' <summary>
            ''' Holds only the host, optionally with a port. Each call adds the scheme and the
            ''' service path around it.
            ''' </summary>
            Private mWebServerUrl As String

            Public Function Execute(ByVal CityId As String, _
            ByVal SQLCommand As String, _
            Optional ByVal DbFile As Integer = dbFileEnum.dbListings, _
            Optional ByVal CursorType As Integer = CursorTypeEnum.adOpenStatic, _
            Optional ByVal CommandType As Integer = CommandTypeEnum.adCmdText, _
            Optional ByVal LockType As Integer = LockTypeEnum.adLockBatchOptimistic, _
            Optional ByRef ErrorText As String = "") As Recordset Implements ElriLinDbInterface.Execute
                Dim rsResults As New Recordset
                Dim sResults As String
                Dim s As New ADODB.Stream
                Dim WS As New WSDbInterface.DbInterface
                ' The property value is placed between the scheme prefix and the service path. A
                ' value that already holds a scheme or a trailing slash would give a malformed
                ' address.
                WS.Url = "http://" + WebServerUrl + "/WebMlsServer/DbInterface.asmx"
                ' The SQL text is passed through EncryptLib.EncryptString. The .NET hash code of
                ' the plain text is encrypted the same way and sent as the last argument.
                ' ErrorText is passed along so the service can fill it.
                sResults = WS.Execute(CityId, _
                EncryptLib.EncryptString(SQLCommand), _
                DbFile, _
                CursorType, _
                CommandType, _
                LockType, _
                ErrorText, _
                EncryptLib.EncryptString(SQLCommand.GetHashCode.ToString()))
                ' The reply is a persisted recordset as text. It is written into an opened ADODB
                ' stream and rewound to position 0 so Recordset.Open reads it from the start
                ' rather than from the end of the written text.
                s.Open()
                s.WriteText(sResults)
                s.Position = 0
                rsResults.Open(s)
                Execute = rsResults
                ' This clears only the local variable. The caller still holds the recordset
                ' assigned to Execute.
                rsResults = Nothing
                WS.Dispose()
            End Function

            Public Function UpdateBatch(ByVal CityId As String, _
            ByRef ErrorText As String, _
            ByVal rsInput As Recordset) As Integer Implements ElriLinDbInterface.UpdateBatch
                Dim s As New ADODB.Stream
                Dim WS As New WSDbInterface.DbInterface
                WS.Url = "http://" + WebServerUrl + "/WebMlsServer/DbInterface.asmx"
                ' Serializes the recordset as XML into the stream so it can travel as text. The
                ' service's integer result is passed back unchanged.
                rsInput.Save(s, PersistFormatEnum.adPersistXML)
                UpdateBatch = WS.UpdateBatch(CityId, ErrorText, s.ReadText)
                WS.Dispose()
            End Function
            Public Property WebServerUrl() As String Implements ElriLinDbInterface.WebServerUrl
                Get
                    WebServerUrl = mWebServerUrl
                End Get
                Set(ByVal Value As String)
                    mWebServerUrl = Value
                End Set
            End Property
        End Class
#End Region

#Region "BatchListings"
        Public Class BatchListings
            Implements ElriLinBatchListings

            Private mWebServerUrl As String

            Public Function Upload(ByVal rsInput As Recordset, ByVal CityId As String, ByVal UserId As String, ByVal UserAccessLevel As Integer, ByVal DbVersion As Integer) As Object Implements ElriLinBatchListings.Upload
                Dim s As New ADODB.Stream
                Dim sResults As String
                Dim WS As New WSBatchListings.BatchListings

                WS.Url = "http://" + WebServerUrl + "/WebMlsServer/BatchListings.asmx"

                ' Same XML serialization as UpdateBatch, so the listings reach the service as one
                ' text argument.
                rsInput.Save(s, PersistFormatEnum.adPersistXML)

                ' The reply is forced to a string before being split into the four-row grid
                ' returned to the caller.
                sResults = CStr(WS.Upload(s.ReadText, CityId, UserId, UserAccessLevel, DbVersion))
                Upload = StringToArray(sResults)

                WS.Dispose()
            End Function

            ''' <summary>
            ''' Turns the service reply into a two-dimensional string array, with tabs separating
            ''' lines and "|" separating fields. The column count comes from the first line and rows
            ''' 0 to 3 are always read. The reply therefore needs at least four lines, and no later
            ''' line may have more fields than the first. Cells past a shorter line's end stay
            ''' Nothing. Example: "a|b", tab, "c|d", tab, "e|f", tab, "g|h" gives a 4 by 2 grid with
            ''' results(0,0)="a" and results(3,1)="h".
            ''' </summary>
            Private Function StringToArray(ByRef ResultsStr As String) As Object
                Dim ResultLines As Object, Fields As Object
                Dim i, j As Long
                Dim results(,) As String

                ResultLines = Split(ResultsStr, vbTab)
                Fields = Split(ResultLines(0), "|")

                ' Upper bounds are inclusive, so this makes four rows and UBound(Fields)+1
                ' columns.
                ReDim results(3, UBound(Fields))
                For i = 0 To 3
                    Fields = Split(ResultLines(i), "|")
                    For j = 0 To UBound(Fields)
                        results(i, j) = Fields(j)
                    Next
                Next

                StringToArray = results

            End Function

            Public Property WebServerUrl() As String Implements ElriLinBatchListings.WebServerUrl
                Get
                    WebServerUrl = mWebServerUrl
                End Get
                Set(ByVal Value As String)
                    mWebServerUrl = Value
                End Set
            End Property

        End Class
#End Region

#Region "DeleteListing"
        Public Class DeleteListing
            Implements ElriLinDeleteListing
            Private mWebServerUrl As String

            ''' <summary>
            ''' Forwards the delete for one listing number. The Boolean and any ErrorText come
            ''' straight from the service.
            ''' </summary>
            Public Function Execute(ByVal CityId As String, ByVal MlsNumber As Integer, ByVal UserId As String, ByRef ErrorText As String) As Boolean Implements ElriLinDeleteListing.Execute
                Dim WS As New WSDeleteListing.DeleteListing
                WS.Url = "http://" + WebServerUrl + "/WebMlsServer/DeleteListing.asmx"
                Execute = WS.Execute(CityId, MlsNumber, UserId, ErrorText)
                WS.Dispose()
            End Function

            Public Property WebServerUrl() As String Implements ElriLinDeleteListing.WebServerUrl
                Get
                    WebServerUrl = mWebServerUrl
                End Get
                Set(ByVal Value As String)
                    mWebServerUrl = Value
                End Set
            End Property

        End Class
#End Region

#Region "MatchMaker"
        Public Class MatchMaker
            Implements ElriLinMatchMaker
            Private mWebServerUrl As String
            ''' <summary>
            ''' The buffer and its writer live across calls so one file can be built up over several
            ''' UploadFile calls.
            ''' </summary>
            Private fs As MemoryStream
            Private w As BinaryWriter
            Private FileName As String
            ''' <summary>
            ''' Call protocol: 1 creates a fresh buffer, and 0 appends Data through the writer.
            ''' Function 2 sends the whole buffer, using Data as the remote file name. Function 3
            ''' discards the buffer. Function 1 must come first. After 2 or 3 the stream is closed,
            ''' so another file needs 1 again before any write.
            ''' </summary>
            Public Sub UploadFile(ByVal Data As Object, Optional ByVal UploadFunction As Integer = 0) Implements ElriLinMatchMaker.UploadFile
                Dim WS As WSMatchMakerInterface.MatchMakerInterface
                Select Case UploadFunction
                    Case 0 'write data
                        w.Write(Data)
                    Case 1 'init
                        fs = New MemoryStream
                        w = New BinaryWriter(fs)
                    Case 2 'close and upload
                        WS = New WSMatchMakerInterface.MatchMakerInterface
                        WS.Url = "http://" + WebServerUrl + "/WebMlsServer/MatchMakerInterface.asmx"
                        ' Flush before ToArray so bytes still held by the writer reach the buffer.
                        w.Flush()
                        WS.UploadFile(fs.ToArray, CStr(Data))
                        WS.Dispose()
                        fs.Close()
                    Case 3 'close no upload
                        w.Close()
                        fs.Close()
                End Select
            End Sub

            ''' <summary>
            ''' Data goes in as the request and comes back as the service's result, or as the error
            ''' text when one is reported. DownloadFunction tells the caller which: 2 for success, 3
            ''' for an error.
            ''' </summary>
            Public Sub DownloadFile(ByRef Data As Object, ByRef DownloadFunction As Integer) Implements ElriLinMatchMaker.DownloadFile
                Dim WS As New WSMatchMakerInterface.MatchMakerInterface
                Dim ErrorText As String
                WS.Url = "http://" + WebServerUrl + "/WebMlsServer/MatchMakerInterface.asmx"
                ErrorText = ""

                Data = WS.DownloadFile(Data, ErrorText)
                ' A nonempty string has a nonzero length, which VB treats as True.
                If Len(ErrorText) Then
                    DownloadFunction = 3
                    Data = ErrorText
                Else
                    DownloadFunction = 2
                End If
                WS.Dispose()
            End Sub
            ''' <summary>
            ''' Passes the request string through and returns the service's reply unchanged.
            ''' </summary>
            Public Function ListProspects(ByVal Data As String) As String Implements ElriLinMatchMaker.ListProspects
                Dim WS As New WSMatchMakerInterface.MatchMakerInterface
                WS.Url = "http://" + WebServerUrl + "/WebMlsServer/MatchMakerInterface.asmx"
                ListProspects = WS.ListProspects(Data)
                WS.Dispose()
            End Function
            Public Sub DeleteFile(ByVal CityId As String, ByVal FileName As String, Optional ByVal DeleteFunction As Integer = 0) Implements ElriLinMatchMaker.DeleteFile
                Dim WS As New WSMatchMakerInterface.MatchMakerInterface
                WS.Url = "http://" + WebServerUrl + "/WebMlsServer/MatchMakerInterface.asmx"
                ' DeleteFunction is forwarded as is; the service decides its meaning.
                WS.DeleteFile(CityId, FileName, DeleteFunction)
                WS.Dispose()
            End Sub
            Public Property WebServerUrl() As String Implements ElriLinMatchMaker.WebServerUrl
                Get
                    WebServerUrl = mWebServerUrl
                End Get
                Set(ByVal Value As String)
                    mWebServerUrl = Value
                End Set
            End Property
        End Class
#End Region

#Region "PhotoInterface"
        Public Class PhotoInterface
            Implements ElriLinPhotoInterface
            Private mWebServerUrl As String
            ''' <summary>
            ''' Kept open across chunk calls. UploadFileName and NewFlag carry state from the init
            ''' step to later chunks.
            ''' </summary>
            Private WebService As WSPhotoInterface.PhotoInterface
            Private UploadFileName As String
            Private NewFlag As Boolean
            ''' <summary>
            ''' Chunked photo upload. Call 1 with the file name to open a proxy, then 0 for each
            ''' byte-array chunk, 3 to send the end marker and 4 to dispose the proxy. Function 2
            ''' does nothing. Functions 0, 3 and 4 use WebService, so init must come first.
            ''' </summary>
            Public Sub UploadPhotoFile(ByRef Data As Object, Optional ByVal UploadFunction As Integer = 0) Implements ElriLinPhotoInterface.UploadPhotoFile
                Select Case UploadFunction
                    Case 0 'regular, data to upload
                        ' Only the first chunk after init is sent with function 1, marking the
                        ' start of a new file; later chunks go as 0. Example: init followed by
                        ' three chunks sends 1, 0, 0. UploadFunction is ByVal, so this change
                        ' stays local.
                        If NewFlag Then
                            UploadFunction = 1 'start of transfer new file
                            NewFlag = False
                        End If
                        ' Data must hold a Byte array here. Any other type makes DirectCast raise
                        ' InvalidCastException.
                        WebService.UploadPhotoFile(DirectCast(Data, Byte()), UploadFileName, UploadFunction)
                    Case 1 'init
                        WebService = New WSPhotoInterface.PhotoInterface
                        WebService.Url = "http://" + WebServerUrl + "/WebMlsServer/PhotoInterface.asmx"
                        UploadFileName = CType(Data, String)
                        NewFlag = True
                    Case 2
                    Case 3
                        ' Dim b(0) makes a one-element array, so the end signal 3 travels with a
                        ' single zero byte.
                        Dim b(0) As Byte
                        WebService.UploadPhotoFile(b, UploadFileName, 3)
                    Case 4
                        WebService.Dispose()
                        WebService = Nothing
                End Select
            End Sub
            Public Function BatchUpdate(ByVal CityId As String, ByVal BatchFileName As String, Optional ByVal PhotoType As Integer = 0) As Integer Implements ElriLinPhotoInterface.BatchUpdate
                ' Reuses a proxy opened by an upload init if one exists; otherwise it makes its
                ' own.
                If WebService Is Nothing Then
                    WebService = New WSPhotoInterface.PhotoInterface
                    WebService.Url = "http://" + WebServerUrl + "/WebMlsServer/PhotoInterface.asmx"
                End If
                BatchUpdate = CInt(WebService.BatchUpdate(CityId, BatchFileName, PhotoType))
                ' The proxy is disposed and cleared afterward in every case. An upload in progress
                ' must therefore be reinitialized with function 1 after a batch update.
                WebService.Dispose()
                WebService = Nothing
            End Function
            Public Property WebServerUrl() As String Implements ElriLinPhotoInterface.WebServerUrl
                Get
                    WebServerUrl = mWebServerUrl
                End Get
                Set(ByVal Value As String)
                    mWebServerUrl = Value
                End Set
            End Property
        End Class
#End Region

#Region "Doc Interface"

        Public Class DocInterface
            Implements ElriLinDocInterface
            Private mWebServerUrl As String

            ''' <summary>
            ''' Forwards the parameter text to the document service. The integer result and
            ''' ErrorText come from the service.
            ''' </summary>
            Public Function Update(ByVal ParmText As String, ByRef ErrorText As String) As Integer Implements ElriLinDocInterface.Update
                Dim WS As New WSDocInterface.DocInterface
                WS.Url = "http://" + WebServerUrl + "/WebMlsServer/DocInterface.asmx"
                Update = WS.Update(ParmText, ErrorText)
                WS.Dispose()
            End Function

            Public Property WebServerUrl() As String Implements ElriLinDocInterface.WebServerUrl
                Get
                    WebServerUrl = mWebServerUrl
                End Get
                Set(ByVal Value As String)
                    mWebServerUrl = Value
                End Set
            End Property

        End Class
#End Region

    End Class
End Namespace
