Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO


''' <summary>
''' Module-level helpers send SQL text to one of five connections, chosen by a Databases value and
''' by DbType, and point Crystal Reports documents at database credentials read from a per-database
''' file. Each helper reassigns the shared cmd variable, and GetDataset also reassigns ada and dset,
''' so a later call replaces the objects left by an earlier one.
''' </summary>
Public Module F2Help

  Public drOra As OracleClient.OracleDataReader
  Public drSql As SqlClient.SqlDataReader
  ''' <summary>
  ''' Holds the row count from the most recent ExecuteQuery; being module-scoped, the value stays in
  ''' place between calls.
  ''' </summary>
  Private intCount As Integer
  ''' <summary>
  ''' Written only by SetCrystalNetIDParams, which stores the NCopies value there and turns a zero,
  ''' missing or unparsable value into 1.
  ''' </summary>
  Public NetIDParamNCopies As Integer

  ''' <summary>
  ''' Holds one row returned by SpSelNetIDParam as properties. If ReadNetIDParam finds no row, the
  ''' properties keep whatever values they already had.
  ''' </summary>
  Public Class NetIDParam

    ''' <summary>
    ''' Single quotes in the type and name are doubled before the values are put into the EXEC text,
    ''' 0 goes in as the third argument, and the name gets one space on each side inside its quotes.
    ''' Example: 5, "Print", "O'Brien" gives EXEC SpSelNetIDParam 5,'Print', 0,' O''Brien ' .
    ''' </summary>
    Public Sub ReadNetIDParam(ByVal pv_NetID As Integer, ByVal pv_ParamType As String, ByVal pv_ParamName As String)
      Dim l_Sql As String
      l_Sql = "EXEC SpSelNetIDParam " & pv_NetID & ",'" & Replace(pv_ParamType, "'", "''") & "', 0,' " & Replace(pv_ParamName, "'", "''") & " ' "
      Dim l_DsIDParams As DataSet = F2Help.GetDataset(l_Sql)
      ' Only the first row is copied; any further rows are ignored.
      If l_DsIDParams.Tables(0).Rows.Count > 0 Then
        ' NetID, ParamID, ParamType, ParamName and Isactive are assigned directly, so a DBNull in
        ' those columns fails the conversion. The other columns go through NullChkRtnValue with
        ' the target FieldType.
        Me.NetID = l_DsIDParams.Tables(0).Rows(0).Item("NetID")
        Me.ParamID = l_DsIDParams.Tables(0).Rows(0).Item("ParamID")
        Me.ParamType = l_DsIDParams.Tables(0).Rows(0).Item("ParamType")
        Me.ParamName = l_DsIDParams.Tables(0).Rows(0).Item("ParamName")
        Me.ParamDescription = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("ParamDescription"), FieldType.StringType)
        Me.ParamValue1 = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("ParamValue1"), FieldType.StringType)
        Me.ParamValue2 = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("ParamValue2"), FieldType.StringType)
        Me.ForUserID = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("ForUserID"), FieldType.StringType)
        Me.modcd = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("modcd"), FieldType.IntegerType)
        Me.submodcd = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("submodcd"), FieldType.IntegerType)
        Me.Isactive = l_DsIDParams.Tables(0).Rows(0).Item("Isactive")
        Me.crtdttm = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("crtdttm"), FieldType.DateType)
        Me.crtusrid = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("crtusrid"), FieldType.StringType)
        Me.updtdttm = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("updtdttm"), FieldType.DateType)
        Me.updtusrid = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("updtusrid"), FieldType.StringType)
        Me.verno = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("verno"), FieldType.IntegerType)
      End If
      ' The dataset is only needed long enough to copy the row, so it is disposed here.
      l_DsIDParams.Dispose()
      l_DsIDParams = Nothing
    End Sub

    Public Property NetID() As Integer
    Public Property ParamID() As Int16
    Public Property ParamType() As String
    Public Property ParamName() As String
    Public Property ParamDescription() As String
    Public Property ParamValue1() As String
    Public Property ParamValue2() As String
    Public Property ForUserID() As String
    Public Property modcd() As Integer
    Public Property submodcd() As Integer
    Public Property Isactive() As Boolean
    Public Property crtdttm() As Date
    Public Property crtusrid() As String
    Public Property updtdttm() As Date
    Public Property updtusrid() As String
    Public Property verno() As Integer

  End Class

  ''' <summary>
  ''' The reader is not returned; it is left in the shared dr for the caller to read and then close,
  ''' for example with CloseDataReader. A ForDB value outside the five listed leaves cmd as the
  ''' previous call left it.
  ''' </summary>
  Public Sub GetDataReader(ByVal strSql As String, Optional ByVal ForDB As Databases = Databases.Hospital)
    If DbType = DatabaseType.eOracle Then
      If ForDB = Databases.Hospital Then
        cmd = New OracleClient.OracleCommand(strSql, cnn)
      ElseIf ForDB = Databases.Pharma Then
        cmd = New OracleClient.OracleCommand(strSql, cnnPharma)
      ElseIf ForDB = Databases.Fa_Ac_Main Then
        cmd = New OracleClient.OracleCommand(strSql, cnnFA)
      ElseIf ForDB = Databases.Attpaydb Then
        cmd = New OracleClient.OracleCommand(strSql, cnnPayroll)
      ElseIf ForDB = Databases.LIS Then
        cmd = New OracleClient.OracleCommand(strSql, cnnLIS)
      End If
      ' With m_bTransactional set to "Y", the command joins tranORA; the SQL Server branch assigns
      ' the same transaction object.
      If m_bTransactional = "Y" Then
        cmd.transaction = tranORA
      End If
    Else '=DatabaseType.eSqlServer
      If ForDB = Databases.Hospital Then
        cmd = New SqlClient.SqlCommand(strSql, cnn)
      ElseIf ForDB = Databases.Pharma Then
        cmd = New SqlClient.SqlCommand(strSql, cnnPharma)
      ElseIf ForDB = Databases.Fa_Ac_Main Then
        cmd = New SqlClient.SqlCommand(strSql, cnnFA)
      ElseIf ForDB = Databases.Attpaydb Then
        cmd = New SqlClient.SqlCommand(strSql, cnnPayroll)
      ElseIf ForDB = Databases.LIS Then
        cmd = New SqlClient.SqlCommand(strSql, cnnLIS)
      End If
      ' A CommandTimeout of 0 lets the command wait without limit, and it is set only in the SQL
      ' Server branch.
      cmd.commandtimeout = 0
      If m_bTransactional = "Y" Then
        cmd.transaction = tranORA
      End If
    End If
    ' cmd is disposed right after ExecuteReader returns, while the reader in dr is still open.
    dr = cmd.ExecuteReader
    cmd.Dispose()
  End Sub

  ''' <summary>
  ''' Builds its command the same way as GetDataReader, but returns the reader as an untyped Object
  ''' and leaves dr untouched. The caller uses the result late-bound or casts it, and must close it.
  ''' </summary>
  Public Function GetDataReaderObj(ByVal strSql As String, Optional ByVal ForDB As Databases = Databases.Hospital)
    Dim d As Object

    If DbType = DatabaseType.eOracle Then
      If ForDB = Databases.Hospital Then
        cmd = New OracleClient.OracleCommand(strSql, cnn)
      ElseIf ForDB = Databases.Pharma Then
        cmd = New OracleClient.OracleCommand(strSql, cnnPharma)
      ElseIf ForDB = Databases.Fa_Ac_Main Then
        cmd = New OracleClient.OracleCommand(strSql, cnnFA)
      ElseIf ForDB = Databases.Attpaydb Then
        cmd = New OracleClient.OracleCommand(strSql, cnnPayroll)
      ElseIf ForDB = Databases.LIS Then
        cmd = New OracleClient.OracleCommand(strSql, cnnLIS)
      End If
      If m_bTransactional = "Y" Then
        cmd.Transaction = tranORA
      End If
    Else '=DatabaseType.eSqlServer
      If ForDB = Databases.Hospital Then
        cmd = New SqlClient.SqlCommand(strSql, cnn)
      ElseIf ForDB = Databases.Pharma Then
        cmd = New SqlClient.SqlCommand(strSql, cnnPharma)
      ElseIf ForDB = Databases.Fa_Ac_Main Then
        cmd = New SqlClient.SqlCommand(strSql, cnnFA)
      ElseIf ForDB = Databases.Attpaydb Then
        cmd = New SqlClient.SqlCommand(strSql, cnnPayroll)
      ElseIf ForDB = Databases.LIS Then
        cmd = New SqlClient.SqlCommand(strSql, cnnLIS)
      End If
      cmd.commandtimeout = 0
      If m_bTransactional = "Y" Then
        cmd.Transaction = tranORA
      End If
    End If
    d = cmd.ExecuteReader
    cmd.Dispose()
    Return d
  End Function


  ''' <summary>
  ''' The adapter stays in the module-level ada so that UpdateDataAdapter can write changes back.
  ''' Each result set the command returns becomes Tables(0), Tables(1) and so on.
  ''' </summary>
  Public Function GetDataset(ByVal strSql As String, Optional ByVal ForDB As Databases = Databases.Hospital) As DataSet
    If DbType = DatabaseType.eOracle Then
      If ForDB = Databases.Hospital Then
        cmd = New OracleClient.OracleCommand(strSql, cnn)
      ElseIf ForDB = Databases.Pharma Then
        cmd = New OracleClient.OracleCommand(strSql, cnnPharma)
      ElseIf ForDB = Databases.Fa_Ac_Main Then
        cmd = New OracleClient.OracleCommand(strSql, cnnFA)
      ElseIf ForDB = Databases.Attpaydb Then
        cmd = New OracleClient.OracleCommand(strSql, cnnPayroll)
      ElseIf ForDB = Databases.LIS Then
        cmd = New OracleClient.OracleCommand(strSql, cnnLIS)
      End If
      If m_bTransactional = "Y" Then
        cmd.transaction = tranORA
      End If
      ada = New OracleClient.OracleDataAdapter(cmd)
    Else '=DatabaseType.eSqlServer
      If ForDB = Databases.Hospital Then
        cmd = New SqlClient.SqlCommand(strSql, cnn)
      ElseIf ForDB = Databases.Pharma Then
        cmd = New SqlClient.SqlCommand(strSql, cnnPharma)
      ElseIf ForDB = Databases.Fa_Ac_Main Then
        cmd = New SqlClient.SqlCommand(strSql, cnnFA)
      ElseIf ForDB = Databases.Attpaydb Then
        cmd = New SqlClient.SqlCommand(strSql, cnnPayroll)
      ElseIf ForDB = Databases.LIS Then
        cmd = New SqlClient.SqlCommand(strSql, cnnLIS)
      End If
      cmd.commandtimeout = 0
      If m_bTransactional = "Y" Then
        cmd.transaction = tranORA
      End If
      ada = New SqlClient.SqlDataAdapter(cmd)
    End If
    ' The returned DataSet is the module's dset, which stays the same object only until the next
    ' GetDataset call replaces it.
    dset = New DataSet
    ada.Fill(dset)
    Return dset
  End Function

  ''' <summary>
  ''' Relies on ada still holding the adapter from the GetDataset call that produced ds. Creating
  ''' the builder over ada lets it generate the insert, update and delete commands from that
  ''' adapter's SELECT. Update errors surface as exceptions, so True is the only value ever
  ''' returned.
  ''' </summary>
  Public Function UpdateDataAdapter(ds As DataSet) As Boolean
    If DbType = DatabaseType.eOracle Then
      Dim oraBuilder As New OracleClient.OracleCommandBuilder(ada)
    ElseIf DbType = DatabaseType.eSqlServer Then
      Dim sqlBuilder As New SqlClient.SqlCommandBuilder(ada)
    End If
    ada.Update(ds)
    Return True
  End Function

  ''' <summary>
  ''' Returns the ExecuteNonQuery result, which is the number of rows affected, and also keeps it in
  ''' intCount.
  ''' </summary>
  Public Function ExecuteQuery(ByVal strSql As String, Optional ByVal ForDB As Databases = Databases.Hospital) As Integer
    If DbType = DatabaseType.eOracle Then
      If ForDB = Databases.Hospital Then
        cmd = New OracleClient.OracleCommand(strSql, cnn)
      ElseIf ForDB = Databases.Pharma Then
        cmd = New OracleClient.OracleCommand(strSql, cnnPharma)
      ElseIf ForDB = Databases.Fa_Ac_Main Then
        cmd = New OracleClient.OracleCommand(strSql, cnnFA)
      ElseIf ForDB = Databases.Attpaydb Then
        cmd = New OracleClient.OracleCommand(strSql, cnnPayroll)
      ElseIf ForDB = Databases.LIS Then
        cmd = New OracleClient.OracleCommand(strSql, cnnLIS)
      End If
      If m_bTransactional = "Y" Then
        cmd.transaction = tranORA
      End If
    Else '=DatabaseType.eSqlServer
      If ForDB = Databases.Hospital Then
        cmd = New SqlClient.SqlCommand(strSql, cnn)
      ElseIf ForDB = Databases.Pharma Then
        cmd = New SqlClient.SqlCommand(strSql, cnnPharma)
      ElseIf ForDB = Databases.Fa_Ac_Main Then
        cmd = New SqlClient.SqlCommand(strSql, cnnFA)
      ElseIf ForDB = Databases.Attpaydb Then
        cmd = New SqlClient.SqlCommand(strSql, cnnPayroll)
      ElseIf ForDB = Databases.LIS Then
        cmd = New SqlClient.SqlCommand(strSql, cnnLIS)
      End If
      cmd.commandtimeout = 0
      If m_bTransactional = "Y" Then
        cmd.transaction = tranORA
      End If
    End If
    intCount = cmd.ExecuteNonQuery
    cmd.Dispose()
    Return intCount
  End Function

  ''' <summary>
  ''' dr is late-bound, so any object with a Close method is accepted. Because the parameter is
  ''' ByVal, setting it to Nothing clears only the local copy.
  ''' </summary>
  Public Sub CloseDataReader(ByVal dr)
    dr.Close()
    dr = Nothing
  End Sub

  ''' <summary>
  ''' Clears the rows and then disposes; as with CloseDataReader, the caller's variable is not set
  ''' to Nothing.
  ''' </summary>
  Public Sub CloseDataSet(ByVal ds As DataSet)
    ds.Clear()
    ds.Dispose()
    ds = Nothing
  End Sub

  ''' <summary>
  ''' Runs one statement against Hospital in its own transaction through DBOraFactory. typ "txt"
  ''' gives text and "sp" a stored procedure; any other value leaves CommandType as DBRequest sets
  ''' it. Failures are rolled back and shown in a message box rather than rethrown.
  ''' </summary>
  Public Sub CommandExecute(ByVal sql As String, ByVal typ As String)
    Dim db As New DBOraFactory
    Try
      Dim req As New DBRequest
      ' BeginExecution must come before ExecuteNonQuery, and CommitExecution runs only if that
      ' call returned without an exception.
      db.BeginExecution("Y", Databases.Hospital)
      With req
        .Command = sql
        If typ = "txt" Then
          .CommandType = CommandType.Text
        ElseIf typ = "sp" Then
          .CommandType = CommandType.StoredProcedure
        End If
        .Role = DBRequest.UserRole.Admin
        .Transactional = True
      End With
      db.ExecuteNonQuery(req, Databases.Hospital)
      db.CommitExecution()
    Catch ex As Exception
      db.RollBackExecution()
      MsgBox(ex.Message, MsgBoxStyle.Information, GV_PRODUCTNAME)
    End Try
  End Sub

  ''' <summary>
  ''' ByRef lets the caller's variable be set to Nothing; when it is already Nothing, nothing
  ''' happens.
  ''' </summary>
  Public Sub CloseCrystalConnection(ByRef ReportDocument As ReportDocument)
    If ReportDocument Is Nothing = False Then
      ReportDocument.Close()
      ReportDocument.Dispose()
      ReportDocument = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Reads the first line of the .sys file for DbName from the startup folder, turns it into a
  ''' connection string with the Rijndael object's Decrypt, and splits out the server, database,
  ''' user and password. These are then applied to every report table whose current database name
  ''' matches.
  ''' </summary>
  Public Sub SetCrystalConnection(ByRef ReportDocument As ReportDocument, Optional ByVal DbName As Databases = Databases.Hospital)

    Dim objAES As New Rijndael
    Dim DbPath As String
    Dim FileSys As StreamReader
    DbPath = Application.StartupPath
    ' A DbName outside the five listed leaves FileSys as Nothing, so the ReadLine below fails.
    If DbName = Databases.Hospital Then
      FileSys = New StreamReader(DbPath & "\CareWorks.sys")
    ElseIf DbName = Databases.Pharma Then
      FileSys = New StreamReader(DbPath & "\CareWorksPharma.sys")
    ElseIf DbName = Databases.Fa_Ac_Main Then
      FileSys = New StreamReader(DbPath & "\CareWorksFA.sys")
    ElseIf DbName = Databases.Attpaydb Then
      FileSys = New StreamReader(DbPath & "\CareWorksPayroll.sys")
    ElseIf DbName = Databases.LIS Then
      FileSys = New StreamReader(DbPath & "\CareWorksLIS.sys")
    End If

    Dim encoded As String
    encoded = FileSys.ReadLine
    FileSys.Close()
    Dim ConnString As String
    ConnString = objAES.Decrypt(encoded)
    ' Fields are positional: the first four parts separated by ";" are used, each split at "=" and
    ' only the piece after the first "=" is kept. Example: "S=srv;D=db;U=u;P=p" yields srv, db, u
    ' and p. Fewer than four parts raises an index error.
    Dim server As String = Split(Split(ConnString, ";")(0), "=")(1)
    Dim database As String = Split(Split(ConnString, ";")(1), "=")(1)
    Dim user As String = Split(Split(ConnString, ";")(2), "=")(1)
    Dim pwd As String = Split(Split(ConnString, ";")(3), "=")(1)
    Dim myTableLogonInfos As New TableLogOnInfos
    Dim myTableLogonInfo As New TableLogOnInfo
    Dim myConnectionInfo As New ConnectionInfo
    With myConnectionInfo
      .ServerName = server
      .DatabaseName = database
      .UserID = user
      .Password = pwd
    End With

    Dim myTables As Tables
    Dim myTable As Table
    myTables = ReportDocument.Database.Tables
    For Each myTable In myTables
      myTableLogonInfo = myTable.LogOnInfo
      ' The comparison is done on upper-cased names, so case does not matter. Tables pointing at
      ' another database keep their own logon.
      If myTable.LogOnInfo.ConnectionInfo.DatabaseName.ToUpper = database.ToUpper Then
        myTableLogonInfo.ConnectionInfo = myConnectionInfo
        myTable.ApplyLogOnInfo(myTableLogonInfo)
      End If
    Next
    objAES = Nothing
    myTableLogonInfos = Nothing
    myTableLogonInfo = Nothing
    myConnectionInfo = Nothing
    myTables.Dispose()
    myTable.Dispose()
  End Sub

  ''' <summary>
  ''' Works the same as SetCrystalConnection, except that each matched table also has its Location
  ''' assigned back to its current value after the logon is applied.
  ''' </summary>
  Public Sub SetCrystalConnectionWithLocation(ByRef ReportDocument As ReportDocument, Optional ByVal DbName As Databases = Databases.Hospital)
    Dim objAES As New Rijndael
    Dim DbPath As String
    Dim FileSys As StreamReader
    DbPath = Application.StartupPath
    If DbName = Databases.Hospital Then
      FileSys = New StreamReader(DbPath & "\CareWorks.sys")
    ElseIf DbName = Databases.Pharma Then
      FileSys = New StreamReader(DbPath & "\CareWorksPharma.sys")
    ElseIf DbName = Databases.Fa_Ac_Main Then
      FileSys = New StreamReader(DbPath & "\CareWorksFA.sys")
    ElseIf DbName = Databases.Attpaydb Then
      FileSys = New StreamReader(DbPath & "\CareWorksPayroll.sys")
    ElseIf DbName = Databases.LIS Then
      FileSys = New StreamReader(DbPath & "\CareWorksLIS.sys")
    End If
    Dim encoded As String
    encoded = FileSys.ReadLine
    FileSys.Close()
    Dim ConnString As String
    ConnString = objAES.Decrypt(encoded)
    Dim server As String = Split(Split(ConnString, ";")(0), "=")(1)
    Dim database As String = Split(Split(ConnString, ";")(1), "=")(1)
    Dim user As String = Split(Split(ConnString, ";")(2), "=")(1)
    Dim pwd As String = Split(Split(ConnString, ";")(3), "=")(1)
    Dim myTableLogonInfos As New TableLogOnInfos
    Dim myTableLogonInfo As New TableLogOnInfo
    Dim myConnectionInfo As New ConnectionInfo
    With myConnectionInfo
      .ServerName = server
      .DatabaseName = database
      .UserID = user
      .Password = pwd
    End With
    Dim myTables As Tables
    Dim myTable As Table
    myTables = ReportDocument.Database.Tables

    For Each myTable In myTables
      myTableLogonInfo = myTable.LogOnInfo
      If myTable.LogOnInfo.ConnectionInfo.DatabaseName.ToUpper = database.ToUpper Then
        myTableLogonInfo.ConnectionInfo = myConnectionInfo
        myTable.ApplyLogOnInfo(myTableLogonInfo)
        ' Runs only for tables whose logon was just replaced, and only after ApplyLogOnInfo.
        myTable.Location = myTable.Location
      End If
    Next
    objAES = Nothing
    myTableLogonInfos = Nothing
    myTableLogonInfo = Nothing
    myConnectionInfo = Nothing
    myTables.Dispose()
    myTable.Dispose()
  End Sub

  ''' <summary>
  ''' Makes two lookups for NetID. The first returns FormulaField rows (limited by ParamID, where
  ''' the default is 0) that set report formulas; the second reads the PrintOptions NCopies value
  ''' into NetIDParamNCopies.
  ''' </summary>
  Public Sub SetCrystalNetIDParams(ByRef ReportDocument As ReportDocument, ByVal NetID As Integer, Optional ByVal ParamID As Integer = 0)
    Dim l_Sql As String
    Dim l_DsIDParams As DataSet

    l_Sql = "EXEC SpSelNetIDParam " & NetID & ",'FormulaField', " & ParamID & " "
    l_DsIDParams = F2Help.GetDataset(l_Sql)
    If l_DsIDParams.Tables(0).Rows.Count > 0 Then
      Dim lv_ParamName As String
      Dim lv_ParamValue1 As String
      For i As Integer = 0 To l_DsIDParams.Tables(0).Rows.Count - 1
        lv_ParamName = l_DsIDParams.Tables(0).Rows(i).Item("ParamName")
        lv_ParamValue1 = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(i).Item("ParamValue1"), FieldType.StringType)
        ' The value is wrapped in single quotes so the formula text is a string literal. Example:
        ' ParamName "Title" with value "Ward A" sets the Title formula to 'Ward A'.
        ReportDocument.DataDefinition.FormulaFields.Item(lv_ParamName).Text = "'" & lv_ParamValue1 & "'"
      Next
    End If
    l_DsIDParams.Dispose()

    'NCopies
    NetIDParamNCopies = 1
    ' The default of 1 is set first, so it stands when this query returns no row.
    l_Sql = "EXEC SpSelNetIDParam " & NetID & ",'PrintOptions',0,'NCopies' "
    l_DsIDParams = F2Help.GetDataset(l_Sql)
    If l_DsIDParams.Tables(0).Rows.Count > 0 Then
      Dim lv_ParamValue1 As String
      Dim lv_IParamValue1 As Integer
      lv_ParamValue1 = NullChkRtnValue(l_DsIDParams.Tables(0).Rows(0).Item("ParamValue1"), FieldType.StringType)
      ' If TryParse fails it leaves 0, which the check below turns into 1. Examples: "3" gives 3,
      ' while "abc" or an empty value gives 0 and then 1.
      Integer.TryParse(lv_ParamValue1, lv_IParamValue1)
      NetIDParamNCopies = lv_IParamValue1
    End If
    ' Catches both a parsed 0 and a failed parse. A negative number passes through unchanged.
    If Val(NetIDParamNCopies) = 0 Then
      NetIDParamNCopies = 1
    End If
    l_DsIDParams.Dispose()

    l_DsIDParams = Nothing
  End Sub

End Module
