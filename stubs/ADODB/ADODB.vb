' Stand-in for Microsoft ADO (ADODB), a Windows COM library that no registry here serves.
' It holds only what ElriLin calls: the enums it sends on the wire, a text Stream, and a
' Recordset that loads and saves a rowset in ADO's XML persistence form.

Public Enum CursorTypeEnum
    adOpenStatic = 3
End Enum

Public Enum CommandTypeEnum
    adCmdText = 1
End Enum

Public Enum LockTypeEnum
    adLockBatchOptimistic = 4
End Enum

Public Enum PersistFormatEnum
    adPersistXML = 1
End Enum

Public Class Stream
    Private Text As String = ""

    Public Property Position As Integer

    Public Sub Open()
        Text = ""
        Position = 0
    End Sub

    Public Sub WriteText(ByVal Data As String)
        Text = Text.Substring(0, Position) & Data
        Position = Text.Length
    End Sub

    Public Function ReadText() As String
        ReadText = Text.Substring(Position)
        Position = Text.Length
    End Function
End Class

Public Class Recordset
    Private Rowset As XDocument

    Public Sub Open(ByVal Source As Stream)
        Rowset = XDocument.Parse(Source.ReadText())
    End Sub

    Public Sub Save(ByVal Destination As Stream, ByVal PersistFormat As PersistFormatEnum)
        Destination.Open()
        Destination.WriteText(Rowset.ToString())
        Destination.Position = 0
    End Sub
End Class
