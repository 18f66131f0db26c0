' Opens the application's database connections from encrypted connection strings, and provides the
' Rijndael wrapper that decrypts them. Each OpenDatabase variant reads the first line of its own
' .sys file, decrypts it through Rijndael.Decrypt into the shared consql field and picks SQL
' Server or Oracle by whether the text contains "Initial Catalog". It then opens the matching
' global connection and calls ReadReg. The connection objects, DbType and CnnTimeOut live
' elsewhere and are shared, so whichever variant runs last decides DbType and consql.
' CloseConnections shuts every connection in one pass.
Option Strict Off
Option Explicit On 

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Public Class clsCon
  ''' <summary>
  ''' Holds the decrypted connection string of the most recent OpenDatabase call, without the
  ''' timeout and MARS prefix that SQL Server connections get; it is shared by all instances and
  ''' read back through CrystalConnect.
  ''' </summary>
  Public Shared consql As String
    ''' <summary>
    ''' Opens the main connection cnn and returns True whenever it reaches the end. A missing file
    ''' only shows a message, and processing continues with whatever consql already holds. A bad
    ''' file or an unreachable server surfaces as an exception from Decrypt or Open, never as False.
    ''' </summary>
    Public Shared Function OpenDatabase() As Boolean
        Dim objmyAES As Rijndael = New Rijndael()
        Dim sConnString As String
        Dim strTimeout As String, strPath As String
        strTimeout = "Connection Timeout=" & Main.CnnTimeOut.ToString & ";"
        strPath = Application.StartupPath
        ' The file is looked up next to the executable through Application.StartupPath, not in the
        ' current directory.
        Dim objFile As FileInfo = New System.IO.FileInfo(strPath & "\" & "CareWorks.sys")
        If objFile.Exists Then
            Dim objread As StreamReader = New StreamReader(strPath & "\" & "CareWorks.sys")
            ' Only the first line is read; an empty file yields Nothing, which the Base64 step in
            ' Decrypt rejects with an exception.
            Dim encoded As String = objread.ReadLine()
            objread.Close()
            consql = objmyAES.Decrypt(encoded)
        Else
            MsgBox("CareWorks.sys is not present in the application server", MsgBoxStyle.Information, GV_PRODUCTNAME)
        End If
        sConnString = consql
        ' The provider is chosen by text alone: a string containing "Initial Catalog" gets a
        ' SqlConnection, and any other string gets an OracleConnection.
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnn = New SqlClient.SqlConnection
            DbType = DatabaseType.eSqlServer
        Else
            cnn = New OracleClient.OracleConnection
            DbType = DatabaseType.eOracle
        End If
        ' Only SQL Server gets the timeout and MultipleActiveResultsets prefix. With CnnTimeOut 30
        ' the string begins "Connection Timeout=30;MultipleActiveResultsets=True;" followed by the
        ' decrypted text. A Connection Timeout inside that text comes later and takes precedence.
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnn.ConnectionString = strTimeout & "MultipleActiveResultsets=True;" & sConnString
        Else
            cnn.ConnectionString = sConnString
        End If
        consql = sConnString
        ' Open runs before ReadReg, so settings are restored only after the connection succeeds;
        ' an exception here skips both ReadReg and the Return.
        cnn.Open()
        ReadReg()
        Return True
    End Function

    ''' <summary>
    ''' An instance property over the shared field, so any clsCon instance returns the string from
    ''' the latest OpenDatabase call, whichever variant that was.
    ''' </summary>
    Public ReadOnly Property CrystalConnect() As String
        Get
            Return consql
        End Get
    End Property

    ''' <summary>
    ''' Repeats the OpenDatabase steps for cnnHospital with its own file. It also overwrites consql
    ''' and DbType, so calling it after OpenDatabase changes what CrystalConnect returns and which
    ''' provider DbType reports.
    ''' </summary>
    Public Shared Function OpenDatabaseHospital() As Boolean
        Dim objmyAES As Rijndael = New Rijndael()
        Dim encoded As String
        Dim sConnString As String
        Dim strTimeout As String
        Dim strPath As String
        strTimeout = "Connection Timeout=" & Main.CnnTimeOut.ToString & ";"
        strPath = Application.StartupPath
        Dim objFile As FileInfo = New System.IO.FileInfo(strPath & "\" & "CareWorksHospital.sys")
        If objFile.Exists Then
            Dim objread As StreamReader = New StreamReader(strPath & "\" & "CareWorksHospital.sys")
            encoded = objread.ReadLine()
            objread.Close()
            consql = objmyAES.Decrypt(encoded)
        Else
            MsgBox("CareWorksHospital.sys is not present in the application server", MsgBoxStyle.Information, GV_PRODUCTNAME)
        End If
        sConnString = consql
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnHospital = New SqlClient.SqlConnection
            DbType = DatabaseType.eSqlServer
        Else
            cnnHospital = New OracleClient.OracleConnection
            DbType = DatabaseType.eOracle
        End If
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnHospital.ConnectionString = strTimeout & "MultipleActiveResultsets=True;" & sConnString
        Else
            cnnHospital.ConnectionString = sConnString
        End If
        cnnHospital.Open()
        ReadReg()
        Return True
    End Function

    ''' <summary>
    ''' Same steps for cnnPharma; it shares the consql and DbType side effects described for the
    ''' hospital variant.
    ''' </summary>
    Public Shared Function OpenDatabasePharma() As Boolean
        Dim objmyAES As Rijndael = New Rijndael()
        Dim encoded As String
        Dim sConnString As String
        Dim strTimeout As String
        Dim strPath As String
        strTimeout = "Connection Timeout=" & Main.CnnTimeOut.ToString & ";"
        strPath = Application.StartupPath
        Dim objFile As FileInfo = New System.IO.FileInfo(strPath & "\" & "CareWorksPharma.sys")
        If objFile.Exists Then
            Dim objread As StreamReader = New StreamReader(strPath & "\" & "CareWorksPharma.sys")
            encoded = objread.ReadLine()
            objread.Close()
            consql = objmyAES.Decrypt(encoded)
        Else
            MsgBox("CareWorksPharma.sys is not present in the application server", MsgBoxStyle.Information, GV_PRODUCTNAME)
        End If
        sConnString = consql
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnPharma = New SqlClient.SqlConnection
            DbType = DatabaseType.eSqlServer
        Else
            cnnPharma = New OracleClient.OracleConnection
            DbType = DatabaseType.eOracle
        End If
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnPharma.ConnectionString = strTimeout & "MultipleActiveResultsets=True;" & sConnString
        Else
            cnnPharma.ConnectionString = sConnString
        End If
        cnnPharma.Open()
        ReadReg()
        Return True

    End Function
    ''' <summary>
    ''' Same steps for cnnFA with its own file, again overwriting consql and DbType.
    ''' </summary>
    Public Shared Function OpenDatabaseFA() As Boolean
        Dim objmyAES As Rijndael = New Rijndael()
        Dim encoded As String
        Dim sConnString As String
        Dim strTimeout As String
        Dim strPath As String
        strTimeout = "Connection Timeout=" & Main.CnnTimeOut.ToString & ";"
        strPath = Application.StartupPath
        Dim objFile As FileInfo = New System.IO.FileInfo(strPath & "\" & "CareWorksFA.sys")
        If objFile.Exists Then
            Dim objread As StreamReader = New StreamReader(strPath & "\" & "CareWorksFA.sys")
            encoded = objread.ReadLine()
            objread.Close()
            consql = objmyAES.Decrypt(encoded)
        Else
            MsgBox("CareWorksFA.sys is not present in the application server", MsgBoxStyle.Information, GV_PRODUCTNAME)
        End If
        sConnString = consql
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnFA = New SqlClient.SqlConnection
            DbType = DatabaseType.eSqlServer
        Else
            cnnFA = New OracleClient.OracleConnection
            DbType = DatabaseType.eOracle
        End If
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnFA.ConnectionString = strTimeout & "MultipleActiveResultsets=True;" & sConnString
        Else
            cnnFA.ConnectionString = sConnString
        End If
        cnnFA.Open()
        ReadReg()
        Return True
    End Function
    ''' <summary>
    ''' Same steps for cnnPayroll with its own file, again overwriting consql and DbType.
    ''' </summary>
    Public Shared Function OpenDatabasePayroll() As Boolean
        Dim objmyAES As Rijndael = New Rijndael()
        Dim encoded As String
        Dim sConnString As String
        Dim strTimeout As String
        Dim strPath As String
        strTimeout = "Connection Timeout=" & Main.CnnTimeOut.ToString & ";"
        strPath = Application.StartupPath
        Dim objFile As FileInfo = New System.IO.FileInfo(strPath & "\" & "CareWorksPayroll.sys")
        If objFile.Exists Then
            Dim objread As StreamReader = New StreamReader(strPath & "\" & "CareWorksPayroll.sys")
            encoded = objread.ReadLine()
            objread.Close()
            consql = objmyAES.Decrypt(encoded)
        Else
            MsgBox("CareWorksPayroll.sys is not present in the application server", MsgBoxStyle.Information, GV_PRODUCTNAME)
        End If
        sConnString = consql
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnPayroll = New SqlClient.SqlConnection
            DbType = DatabaseType.eSqlServer
        Else
            cnnPayroll = New OracleClient.OracleConnection
            DbType = DatabaseType.eOracle
        End If
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnPayroll.ConnectionString = strTimeout & "MultipleActiveResultsets=True;" & sConnString
        Else
            cnnPayroll.ConnectionString = sConnString
        End If
        cnnPayroll.Open()
        ReadReg()
        Return True
    End Function
    ''' <summary>
    ''' Same steps for cnnLIS; the swapped order of the path and timeout lines has no effect.
    ''' </summary>
    Public Shared Function OpenDatabaseLIS() As Boolean
        Dim objmyAES As Rijndael = New Rijndael()
        Dim encoded As String
        Dim sConnString As String
        Dim strTimeout As String
        Dim strPath As String
        strPath = Application.StartupPath
        strTimeout = "Connection Timeout=" & Main.CnnTimeOut.ToString & ";"
        Dim objFile As FileInfo = New System.IO.FileInfo(strPath & "\" & "CareWorksLIS.sys")
        If objFile.Exists Then
            Dim objread As StreamReader = New StreamReader(strPath & "\" & "CareWorksLIS.sys")
            encoded = objread.ReadLine()
            objread.Close()
            consql = objmyAES.Decrypt(encoded)
        Else
            MsgBox("CareWorksLIS.sys is not present in the application server", MsgBoxStyle.Information, GV_PRODUCTNAME)
        End If
        sConnString = consql
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnLIS = New SqlClient.SqlConnection
            DbType = DatabaseType.eSqlServer
        Else
            cnnLIS = New OracleClient.OracleConnection
            DbType = DatabaseType.eOracle
        End If
        If (InStr(sConnString, "Initial Catalog") > 0) Then
            cnnLIS.ConnectionString = strTimeout & "MultipleActiveResultsets=True;" & sConnString
        Else
            cnnLIS.ConnectionString = sConnString
        End If
        cnnLIS.Open()
        ReadReg()
        Return True
    End Function


    ''' <summary>
    ''' On Error Resume Next lets the sequence continue past a connection that is Nothing or fails
    ''' to close, so each remaining connection is still closed and disposed.
    ''' </summary>
    Public Shared Sub CloseConnections()
        On Error Resume Next

        cnn.close()
        cnn.dispose()
        cnnHospital.close()
        cnnHospital.dispose()
        cnnPayroll.close()
        cnnPayroll.dispose()
        cnnFA.close()
        cnnFA.dispose()
        cnnPharma.close()
        cnnPharma.dispose()
        cnnLIS.close()
        cnnLIS.dispose()
    End Sub

    ''' <summary>
    ''' Every OpenDatabase function calls this after its connection opens. The user and rights kept
    ''' under "SS-CareWorks" (the keys SetReg writes and SetRights reads under rule 592) come back
    ''' into the Security globals; with no user kept, they stay as they are.
    ''' </summary>
    Public Shared Sub ReadReg()
        ' GetSetting reads the per-user registry area that Visual Basic keeps for application
        ' settings, and returns the "" default when a key is absent.
        Dim usrId As String = GetSetting("SS-CareWorks", "MAIN", "USERID", "")
        If usrId = "" Then Exit Sub
        Gv_Usr_Id = usrId
        gv_save = GetSetting("SS-CareWorks", usrId, "Save", "")
        gv_delete = GetSetting("SS-CareWorks", usrId, "Delete", "")
        gv_print = GetSetting("SS-CareWorks", usrId, "Print", "")
        ' Val turns a missing value "" into 0, so gv_shft and gv_FinYear become 0 instead of
        ' raising an error; a stored "3" gives 3.
        gv_shft = Val(GetSetting("SS-CareWorks", "MAIN", "Shift", ""))
        gv_FinYear = Val(GetSetting("SS-CareWorks", "fa", "yr", ""))
    End Sub
End Class

''' <summary>
''' Wraps RijndaelManaged with a key and IV held in the instance, turning strings into Base64
''' ciphertext and back. The output of Encrypt is the form that Decrypt, and therefore the .sys
''' files, expect.
''' </summary>
Public Class Rijndael


    ''' <summary>
    ''' 24 bytes make a 192-bit key, a size Rijndael accepts. CreateEncryptor and CreateDecryptor
    ''' take it directly, in place of the 256-bit default that KeySize reports.
    ''' </summary>
    Private _key() As Byte = New Byte(23) {} ' placeholder: 24-byte key

    ''' <summary>
    ''' The IV length must equal the 128-bit block size, hence 16 bytes. Encrypt and Decrypt must
    ''' share it, or the first decrypted block comes out garbled.
    ''' </summary>
    Private _iv() As Byte = New Byte(15) {} ' placeholder: 16-byte IV
    ''' <summary>
    ''' Reports the default block size of a fresh RijndaelManaged, 128 bits, and nothing tied to
    ''' _key or _iv.
    ''' </summary>
    Public Function BlockSize() As Integer

        Dim objAES As New System.Security.Cryptography.RijndaelManaged
        Return objAES.BlockSize

    End Function
    ''' <summary>
    ''' Reports the default 256-bit key size of a fresh instance, which differs from the 192-bit
    ''' _key actually used.
    ''' </summary>
    Public Function KeySize() As Integer

        Dim objAES As New System.Security.Cryptography.RijndaelManaged
        Return objAES.KeySize

    End Function
    ''' <summary>
    ''' Reverses Encrypt: the Base64 text becomes ciphertext, and the CryptoStream decrypts it in
    ''' the default CBC mode and strips the PKCS7 padding. StreamReader then decodes the bytes as
    ''' UTF-8, matching the UTF8Encoding in Encrypt. Input that is not Base64, Nothing, or
    ''' ciphertext made with another key fails with an exception that is passed on to the caller.
    ''' </summary>
    Public Function Decrypt(ByVal data As String) As String

        Try
            ' Decode the Base64 input into a buffer
            Dim buffer() As Byte = System.Convert.FromBase64String(data)

            ' Create a MemoryStream that is prepopulated with the 'encoded' buffer
            Dim memStrIn As New System.IO.MemoryStream(buffer, 0, buffer.Length)

            ' Instantiate our Rijndael object
            Dim objAES As New System.Security.Cryptography.RijndaelManaged

            ' The CryptoStream will take the RijndaelManaged object, the byte() key and IV, the mode, and our
            ' memory stream containing the 'encoded' message and decrypt it
            Dim csDec As New System.Security.Cryptography.CryptoStream(memStrIn, _
                                                                        objAES.CreateDecryptor(_key, _iv), _
                                                                        System.Security.Cryptography.CryptoStreamMode.Read)
            Dim strmRd As New System.IO.StreamReader(csDec)
            Return strmRd.ReadToEnd()

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Encodes the text as UTF-8, encrypts it and returns Base64. PKCS7 padding always adds at
    ''' least one byte, so a 10-byte string becomes 16 bytes of ciphertext (24 Base64 characters)
    ''' and a 16-byte string becomes 32 bytes (44 characters).
    ''' </summary>
    Public Function Encrypt(ByVal data As String) As String

        Try

            ' Use UTF8Encoding since our data is a string, contains Unicode, and we want a byte() result
            Dim objUTF8 As New System.Text.UTF8Encoding
            ' Get the bytes from the text we want to encrypt 
            Dim buffer() As Byte = objUTF8.GetBytes(data)

            ' Create a memory stream
            Dim memStrOut As New System.IO.MemoryStream
            ' Instantiate our Rijndael object
            Dim objAES As New System.Security.Cryptography.RijndaelManaged

            ' The CryptoStream will take the RijndaelManaged object, the byte() key and IV, the mode, and our
            ' memory stream and encrypt it
            Dim csEnc As New System.Security.Cryptography.CryptoStream(memStrOut, _
                                                                       objAES.CreateEncryptor(_key, _iv), _
                                                                       System.Security.Cryptography.CryptoStreamMode.Write)

            ' Write our encrypted data to the memory stream
            csEnc.Write(buffer, 0, buffer.Length)
            ' FlushFinalBlock writes the padded last block; without it that block would be missing
            ' and Decrypt would fail. GetBuffer, used next, returns the whole internal array,
            ' which can be longer than the data, so Length limits the Base64 to the bytes actually
            ' written.
            csEnc.FlushFinalBlock()

            ' Base64 encode the result and return it
            Return System.Convert.ToBase64String(memStrOut.GetBuffer, 0, CInt(memStrOut.Length))

        Catch ex As Exception

            Throw ex

        End Try

    End Function

End Class
