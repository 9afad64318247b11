Option Strict On
Imports System.Security
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Module EncryptLib

    Private Const EncryptionKey As String = "ChangeMe"
    Private Key() As Byte = {}
    Private IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}


#Region "Documentation"
    ' '' Class members
    ''
    '' IV - represents the start data byte from which the end of previous block is
    '' XOR's - it gives an extra level of encryption
    ''
    '' Key - represents the secret key that is used to Encrypt and Decrypt the data
    ''
    '' DecryptString - decrypts an encrypted base64string into an string
    ''
    '' EncryptString - encrypts the Plain text into a Encrypted base64string. It converts
    ''               the plain text into a byte array and then encrypts the byte by byte
    ''               using a encryptor and then transforms into base64string
    ''
    ''
    '' DecryptByteArray - decrypts an encrypted byte array into a byte array
    ''
    '' EncryptByteArray - encrypts a byte array into an encrypted byte array

#End Region

#Region "String Functions"

    ' DESCryptoServiceProvider object and related class

    Public Function DecryptString(ByRef stringToDecrypt As String, Optional ByVal sEncryptionKey As String = EncryptionKey) As String


        Dim inputByteArray() As Byte

        Key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))

        Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
        inputByteArray = Convert.FromBase64String(stringToDecrypt)
        Dim ms As New System.IO.MemoryStream()
        Dim cs As New System.Security.Cryptography.CryptoStream(ms, _
        des.CreateDecryptor(Key, IV), System.Security.Cryptography.CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
    End Function 'DecryptString


    Public Function EncryptString(ByRef stringToEncrypt As String, Optional ByVal SEncryptionKey As String = EncryptionKey) As String

        Key = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))
        Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
        Dim inputByteArray() As Byte
        inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt)
        Dim ms As New System.IO.MemoryStream()
        Dim cs As New System.Security.Cryptography.CryptoStream(ms, _
        des.CreateEncryptor(Key, IV), System.Security.Cryptography.CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Return Convert.ToBase64String(ms.ToArray())

    End Function

#End Region

#Region "ByteArray Functions"

    Public Function DecryptByteArray(ByRef ByteArrayToDecrypt() As Byte, Optional ByVal sEncryptionKey As String = EncryptionKey) As Byte()

        Key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))

        Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()

        Dim Ms As New System.IO.MemoryStream()

        Dim cs As New System.Security.Cryptography.CryptoStream(Ms, _
        des.CreateDecryptor(Key, IV), System.Security.Cryptography.CryptoStreamMode.Write)

        cs.Write(ByteArrayToDecrypt, 0, ByteArrayToDecrypt.Length)
        cs.FlushFinalBlock() 'This will add the end of Virtual Stream from MS

        Return Ms.ToArray 'Converts the Virtual Stream back to an array and returns

    End Function

    Public Function EncryptByteArray(ByRef ByteArrayToEncrypt() As Byte, Optional ByVal SEncryptionKey As String = EncryptionKey) As Byte()

        Key = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))
        Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
        Dim Ms As New System.IO.MemoryStream()
        Dim cs As New System.Security.Cryptography.CryptoStream(Ms, _
        des.CreateEncryptor(Key, IV), System.Security.Cryptography.CryptoStreamMode.Write)
        cs.Write(ByteArrayToEncrypt, 0, ByteArrayToEncrypt.Length)
        cs.FlushFinalBlock()

        Return Ms.ToArray
    End Function

#End Region

End Module
