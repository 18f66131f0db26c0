' Runs database requests for several application databases against either Oracle or SQL Server,
' picking the provider from DbType and the connection from the ForDB choice. Each Execute method
' builds a late-bound command, copies the DBRequest text, command type and parameters onto it,
' runs it and wraps the result in a DB result object. ExecuteDataSet and ExecuteNonQuery return
' output parameter values by replacing the caller's ByRef request with a new one that holds only
' those outputs. Transactions are shared: BeginExecution stores one transaction in tranORA and
' sets the shared flag, and later calls enlist until CommitExecution or RollBackExecution resets
' it.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Public Class DBOraFactory
    Inherits DBAbstractFactory
    ''' <summary>
    ''' Held as Object so the same field can carry an OracleTransaction or a SqlTransaction, which
    ''' makes every Commit, Rollback and Transaction assignment on it late-bound. Until a
    ''' BeginTransaction result is stored, it is a plain Object with no Commit or Rollback.
    ''' </summary>
    Public Shared tranORA As Object = New Object
    ''' <summary>
    ''' Shared, so a "Y" set by one caller makes every later ExecuteDataSet and ExecuteNonQuery,
    ''' through any instance, enlist in tranORA until that transaction is committed or rolled back.
    ''' </summary>
    Public Shared m_bTransactional As String
    ''' <summary>
    ''' Instance wrapper over the shared field. ExecuteDataSet, ExecuteNonQuery, CommitExecution and
    ''' RollBackExecution test this value, while ExecuteDataReader and ExecuteScalar test
    ''' Request.Transactional instead.
    ''' </summary>
    Public Property Transactional() As String
        Get
            Return m_bTransactional
        End Get
        Set(ByVal Value As String)
            m_bTransactional = Value
        End Set
    End Property
    Public Overrides Sub BeginExecution(ByVal strTransaction As String, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital)
        ' UCase lets "y" count as well. Any other value does nothing at all, leaving both the flag
        ' and tranORA as they were.
        If UCase(strTransaction) = "Y" Then
            ' The flag is set before the connection is picked, so a ForDB outside the five handled
            ' below leaves it "Y" while tranORA keeps its previous value.
            Transactional = "Y"
            If ForDB = GeneralModule.Databases.Hospital Then
                ' Each branch begins the transaction on the same connection that the Execute
                ' methods pick for that ForDB. Later calls must therefore pass the same ForDB, or
                ' their command and transaction sit on different connections.
                tranORA = cnn.BeginTransaction
            ElseIf ForDB = GeneralModule.Databases.Pharma Then
                tranORA = cnnPharma.BeginTransaction
            ElseIf ForDB = GeneralModule.Databases.Fa_Ac_Main Then
                tranORA = cnnFA.BeginTransaction
            ElseIf ForDB = GeneralModule.Databases.Attpaydb Then
                tranORA = cnnPayroll.Begintransaction
            ElseIf ForDB = GeneralModule.Databases.LIS Then
                tranORA = cnnLIS.Begintransaction
            End If
        End If
    End Sub
    Public Overrides Sub CommitExecution()
        ' When no transaction was begun, the commit is skipped and only the Finalize call runs.
        If Transactional = "Y" Then
            tranORA.Commit()
            ' Resetting to "N" stops later calls from enlisting in the committed transaction,
            ' whose reference tranORA still holds.
            Transactional = "N"
        End If
        ' Finalize here only calls the base finalizer. It neither closes connections nor clears
        ' tranORA.
        Me.Finalize()
    End Sub
    ''' <summary>
    ''' Returns the reader wrapped in DBOraDataReader without closing it, so closing it is left to
    ''' the caller. Parameter names are passed as given, without the "@" prefix used for SQL Server
    ''' elsewhere, and enlistment follows Request.Transactional rather than the shared flag.
    ''' </summary>
    Public Overrides Function ExecuteDataReader(ByRef Request As DBRequest, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital) As DBDataReader
        Dim Command, parameter As Object
        Dim Param As DBRequest.Parameter
        Dim OraDataReader As New DBOraDataReader
        ' eOracle selects OracleClient and eSqlServer selects SqlClient. Any other DbType leaves
        ' Command as Nothing, so the first late-bound call on it fails.
        If DbType = DatabaseType.eOracle Then
            Command = New OracleClient.OracleCommand
        ElseIf DbType = DatabaseType.eSqlServer Then
            Command = New SqlClient.SqlCommand
        End If
        Try
            If ForDB = GeneralModule.Databases.Hospital Then
                Command.Connection = cnn
            ElseIf ForDB = GeneralModule.Databases.Pharma Then
                Command.Connection = cnnPharma
            ElseIf ForDB = GeneralModule.Databases.Fa_Ac_Main Then
                Command.Connection = cnnFA
            ElseIf ForDB = GeneralModule.Databases.Attpaydb Then
                Command.Connection = cnnPayroll
            ElseIf ForDB = GeneralModule.Databases.LIS Then
                Command.Connection = cnnLIS
            End If
            Command.CommandText = Request.Command
            Command.CommandType = Request.CommandType
            If Request.Parameters.Count > 0 Then
                For Each Param In Request.Parameters
                    parameter = Command.Parameters.Add(Param.ParamName, Param.ParamValue)
                Next
            End If
            If Request.Transactional = True Then
                ' No transaction is started here. The request flag assumes BeginExecution has
                ' already stored one for this connection.
                Command.Transaction = tranORA
            End If
            'Call Execute
            OraDataReader.ReturnedDataReader = Command.ExecuteReader
            ExecuteDataReader = OraDataReader
        Catch ex As System.Exception
            'Clean up an close
            If Request.Transactional = True Then tranORA.Rollback()
            ' Re-raised as a plain System.Exception carrying only the message, so callers can't
            ' catch OracleException or SqlException or see the original stack.
            Throw (New System.Exception(ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Fills one DataSet from the command. When the request has parameters, it also swaps the ByRef
    ''' Request for one carrying only the non-cursor output values.
    ''' </summary>
    Public Overrides Function ExecuteDataSet(ByRef Request As DBRequest, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital) As DBDataSet
        Dim Command, parameter, DataAdaptor As Object
        If DbType = DatabaseType.eOracle Then
            Command = New OracleClient.OracleCommand
        ElseIf DbType = DatabaseType.eSqlServer Then
            Command = New SqlClient.SqlCommand
        End If
        Dim OraDataSet As New DBOraDataSet
        Dim Param As DBRequest.Parameter
        Dim ParamOut As DBRequest.Parameter
        Dim requestOut As DBRequest = New DBRequest
        Try
            If ForDB = GeneralModule.Databases.Hospital Then
                Command.Connection = cnn
            ElseIf ForDB = GeneralModule.Databases.Pharma Then
                Command.Connection = cnnPharma
            ElseIf ForDB = GeneralModule.Databases.Fa_Ac_Main Then
                Command.Connection = cnnFA
            ElseIf ForDB = GeneralModule.Databases.Attpaydb Then
                Command.Connection = cnnPayroll
            ElseIf ForDB = GeneralModule.Databases.LIS Then
                Command.Connection = cnnLIS
            End If
            If DbType = DatabaseType.eSqlServer Then
                Dim Dots() As String = Split(Request.Command, ".")
                ' A packaged name such as "PKGPATIENT.GETLIST" becomes the procedure
                ' "PKGPATIENT_GETLIST" on SQL Server. Only the first two dot parts are kept and
                ' the "PKG" test is case-sensitive. A PKG name with no dot makes Dots(1) out of
                ' range, and the catch below then rolls back and rethrows.
                If Mid(Dots(0), 1, 3) = "PKG" Then
                    Command.CommandText = Dots(0) & "_" & Dots(1)
                Else
                    Command.CommandText = Request.Command
                End If
            Else
                Command.CommandText = Request.Command
            End If

            Command.CommandType = Request.CommandType
            Command.CommandTimeout = Request.CommandTimeout
            If Request.Parameters.Count > 0 Then
                For Each Param In Request.Parameters
                    ' Output parameters are declared by type and size because no value is sent.
                    ' On Oracle, cursor outputs supply the result sets that Fill reads.
                    If Param.ParamDirection = ParameterDirection.Output Then
                        If DbType = DatabaseType.eOracle Then
                            parameter = Command.Parameters.Add(Param.ParamName, Param.ParamType, Param.ParamSize)
                            parameter.Direction = ParameterDirection.Output
                        ElseIf DbType = DatabaseType.eSqlServer Then
                            ' SqlClient names carry the "@" prefix, and the same prefix is used
                            ' again when output values are read back after Fill.
                            parameter = Command.Parameters.Add("@" & Param.ParamName, Param.ParamType, Param.ParamSize)
                            parameter.Direction = ParameterDirection.Output
                        End If
                    Else
                        If DbType = DatabaseType.eOracle Then
                            parameter = Command.Parameters.Add(Param.ParamName, Param.ParamValue)
                        ElseIf DbType = DatabaseType.eSqlServer Then
                            ' Values whose culture-formatted text matches one of these
                            ' default-date or midnight forms are sent as DBNull. A real midnight
                            ' time that formats this way is nulled as well. A Nothing value fails
                            ' on ToString here and goes to the catch below.
                            If Param.ParamValue.ToString = "01/01/0001" _
                               Or Param.ParamValue.ToString = "1/1/0001" _
                               Or Param.ParamValue.ToString = "12:00:00 AM" _
                               Or Param.ParamValue.ToString = "12:0:00 AM" _
                               Or Param.ParamValue.ToString = "01/01/0001 00:00" _
                               Or Param.ParamValue.ToString = "1/1/0001 00:00" Then
                                parameter = Command.Parameters.Add("@" & Param.ParamName, DBNull.Value)
                            Else
                                parameter = Command.Parameters.Add("@" & Param.ParamName, Param.ParamValue)
                            End If
                        End If
                    End If
                Next
            End If
            ' Enlistment follows the shared flag, not Request.Transactional, so a transaction
            ' begun through any instance is used here.
            If Transactional = "Y" Then
                Command.Transaction = tranORA
            End If
            If DbType = DatabaseType.eOracle Then
                DataAdaptor = New OracleClient.OracleDataAdapter(Command)
            ElseIf DbType = DatabaseType.eSqlServer Then
                DataAdaptor = New SqlClient.SqlDataAdapter(Command)
            End If
            'Call Execute
            DataAdaptor.Fill(OraDataSet.ReturnedDataSet)
            ' Output values exist only after Fill has run the command. Cursor outputs are skipped
            ' because their rows were consumed into the DataSet.
            If Request.Parameters.Count > 0 Then
                For Each Param In Request.Parameters
                    If DbType = DatabaseType.eOracle Then
                        If Param.ParamDirection = ParameterDirection.Output And (Not Param.ParamType = DBRequest.DtType.Cursor) Then
                            ParamOut = New DBRequest.Parameter
                            ParamOut.ParamName = Param.ParamName
                            ParamOut.ParamValue = Command.Parameters(Param.ParamName).Value
                            requestOut.Parameters.Add(ParamOut, Nothing, Nothing, Nothing)
                        End If
                    ElseIf DbType = DatabaseType.eSqlServer Then
                        If Param.ParamDirection = ParameterDirection.Output And (Not Param.ParamType = DBRequest.DtType.Cursor) Then
                            ParamOut = New DBRequest.Parameter
                            ParamOut.ParamName = Param.ParamName
                            ParamOut.ParamValue = Command.Parameters.Item("@" & Param.ParamName).Value
                            requestOut.Parameters.Add(ParamOut, Nothing, Nothing, Nothing)
                        End If
                    End If

                Next
                ' The ByRef swap drops the inputs and other request settings. For example, two
                ' inputs plus one number output leave the caller with a single parameter holding
                ' the returned number.
                Request = requestOut
            End If
            ExecuteDataSet = OraDataSet
        Catch OraEx As OracleClient.OracleException
            ' Each provider's exception takes the same path: RollBackExecution acts only if the
            ' shared flag is "Y", and then only the message is rethrown.
            RollBackExecution()
            Throw (New System.Exception(OraEx.Message))
        Catch SqlEx As SqlClient.SqlException
            RollBackExecution()
            Throw (New System.Exception(SqlEx.Message))
        Catch ex As System.Exception
            RollBackExecution()
            Throw (New System.Exception(ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Runs the command for its side effects and stores the row count in Request.AffectedRecords.
    ''' With no Try here, provider exceptions reach the caller unchanged and no rollback is made by
    ''' this method.
    ''' </summary>
    Public Overrides Function ExecuteNonQuery(ByRef Request As DBRequest, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital) As DBNonQuery
        Dim Command, parameter As Object
        Dim Param As DBRequest.Parameter
        Dim ParamOut As DBRequest.Parameter
        Dim requestOut As DBRequest = New DBRequest
        If DbType = DatabaseType.eOracle Then
            Command = New OracleClient.OracleCommand
        ElseIf DbType = DatabaseType.eSqlServer Then
            Command = New SqlClient.SqlCommand
        End If
        If ForDB = GeneralModule.Databases.Hospital Then
            Command.Connection = cnn
        ElseIf ForDB = GeneralModule.Databases.Pharma Then
            Command.Connection = cnnPharma
        ElseIf ForDB = GeneralModule.Databases.Fa_Ac_Main Then
            Command.Connection = cnnFA
        ElseIf ForDB = GeneralModule.Databases.Attpaydb Then
            Command.Connection = cnnPayroll
        ElseIf ForDB = GeneralModule.Databases.LIS Then
            Command.Connection = cnnLIS
        End If
        Dim aSplit() As String
        If DbType = DatabaseType.eSqlServer Then
            aSplit = Split(Request.Command, ".")
            If Mid(aSplit(0), 1, 3) = "PKG" Then
                Command.CommandText = aSplit(0) & "_" & aSplit(1)
            Else
                Command.CommandText = Request.Command
            End If
        ElseIf DbType = DatabaseType.eOracle Then
            Command.CommandText = Request.Command
        End If
        Command.CommandType = Request.CommandType
        Command.CommandTimeout = Request.CommandTimeout
        If Request.Parameters.Count > 0 Then
            For Each Param In Request.Parameters
                If DbType = DatabaseType.eSqlServer Then
                    If Param.ParamDirection = ParameterDirection.Output Then
                        ' The generic Character, Number and Varchar codes are swapped for their
                        ' SQL Server counterparts on the Param before Add. Any other type passes
                        ' through unchanged.
                        If (Param.ParamType = DBRequest.DtType.Character) Then
                            Param.ParamType = DBRequest.DtType.SqlChar
                        End If
                        If (Param.ParamType = DBRequest.DtType.Number) Then
                            Param.ParamType = DBRequest.DtType.SqlFloat
                        End If
                        If (Param.ParamType = DBRequest.DtType.Varchar) Then
                            Param.ParamType = DBRequest.DtType.SqlVarChar
                        End If
                        parameter = Command.Parameters.Add("@" & Param.ParamName, Param.ParamType, Param.ParamSize)
                        parameter.Direction = ParameterDirection.Output
                    Else
                        ' Unlike ExecuteDataSet, a Nothing value becomes DBNull before the
                        ' default-date text test can call ToString on it.
                        If Param.ParamValue Is Nothing Then
                            parameter = Command.Parameters.Add("@" & Param.ParamName, DBNull.Value)
                        Else
                            If Param.ParamValue.ToString = "01/01/0001" Or _
                            Param.ParamValue.ToString = "1/1/0001" Or _
                            Param.ParamValue.ToString = "12:00:00 AM" Or _
                            Param.ParamValue.ToString = "12:0:00 AM" Or _
                            Param.ParamValue.ToString = "01/01/0001 00:00" Or _
                            Param.ParamValue.ToString = "1/1/0001 00:00" Then
                                parameter = Command.Parameters.Add("@" & Param.ParamName, DBNull.Value)
                            Else
                                parameter = Command.Parameters.Add("@" & Param.ParamName, Param.ParamValue)
                            End If
                        End If
                    End If
                ElseIf DbType = DatabaseType.eOracle Then
                    If Param.ParamDirection = ParameterDirection.Output Then
                        parameter = Command.Parameters.Add(Param.ParamName, Param.ParamType, Param.ParamSize)
                        parameter.Direction = ParameterDirection.Output
                    Else
                        If Param.ParamValue Is Nothing Then
                            ' Oracle inputs get the same Nothing-to-DBNull rule but no
                            ' default-date test, so an unset date is sent as a value.
                            parameter = Command.Parameters.Add(Param.ParamName, DBNull.Value)
                        Else
                            parameter = Command.Parameters.Add(Param.ParamName, Param.ParamValue)
                        End If
                    End If
                End If
            Next
        End If
        If Transactional = "Y" Then
            Command.Transaction = tranORA
        End If
        'Call Execute
        Request.AffectedRecords = Command.ExecuteNonQuery
        ' The count is copied so it survives the request swap below. With no parameters, no swap
        ' happens and Request already holds the count.
        requestOut.AffectedRecords = Request.AffectedRecords
        If Request.Parameters.Count > 0 Then
            For Each Param In Request.Parameters
                If DbType = DatabaseType.eSqlServer Then
                    If Param.ParamDirection = ParameterDirection.Output And (Not Param.ParamType = DBRequest.DtType.Cursor) Then
                        ParamOut = New DBRequest.Parameter
                        ParamOut.ParamName = Param.ParamName
                        ParamOut.ParamValue = Command.Parameters.Item("@" & Param.ParamName).Value
                        requestOut.Parameters.Add(ParamOut, Nothing, Nothing, Nothing)
                    End If
                ElseIf DbType = DatabaseType.eOracle Then
                    If Param.ParamDirection = ParameterDirection.Output And (Not Param.ParamType = DBRequest.DtType.Cursor) Then
                        ParamOut = New DBRequest.Parameter
                        ParamOut.ParamName = Param.ParamName
                        ParamOut.ParamValue = Command.Parameters(Param.ParamName).Value
                        requestOut.Parameters.Add(ParamOut, Nothing, Nothing, Nothing)
                    End If
                End If
            Next
            ' As in ExecuteDataSet, the caller's request is replaced and keeps only the outputs
            ' plus AffectedRecords.
            Request = requestOut
        End If
    End Function
    ''' <summary>
    ''' Reads the first column of the first row through a data reader. Errors are not thrown: they
    ''' are stored in Request.Exception and the function returns Nothing, so callers need to check
    ''' both.
    ''' </summary>
    Public Overrides Function ExecuteScalar(ByRef Request As DBRequest, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital) As DBScalar
        Dim OraScalar As New DBOraScalar
        Dim Command, parameter As Object
        Try
            Dim Param As DBRequest.Parameter
            If DbType = DatabaseType.eOracle Then
                Command = New OracleClient.OracleCommand
            ElseIf DbType = DatabaseType.eSqlServer Then
                Command = New SqlClient.SqlCommand
            End If
            If ForDB = GeneralModule.Databases.Hospital Then
                Command.Connection = cnn
            ElseIf ForDB = GeneralModule.Databases.Pharma Then
                Command.Connection = cnnPharma
            ElseIf ForDB = GeneralModule.Databases.Fa_Ac_Main Then
                Command.Connection = cnnFA
            ElseIf ForDB = GeneralModule.Databases.Attpaydb Then
                Command.Connection = cnnPayroll
            ElseIf ForDB = GeneralModule.Databases.LIS Then
                Command.Connection = cnnLIS
            End If
            Command.CommandText = Request.Command
            Command.CommandType = Request.CommandType
            If Request.Parameters.Count > 0 Then
                For Each Param In Request.Parameters
                    parameter = Command.Parameters.Add(Param.ParamName, Param.ParamValue)
                Next
            End If
            If Request.Transactional = True Then
                ' Unlike the other methods, this begins and later commits its own transaction on
                ' the command's connection. It overwrites the shared tranORA without setting the
                ' shared flag.
                tranORA = Command.Connection.BeginTransaction
                Command.Transaction = tranORA
            End If
            'Call Execute
            If DbType = DatabaseType.eOracle Then
                Dim Objreader As OracleClient.OracleDataReader = Command.ExecuteReader
                ' The result of Read is not checked, so an empty result makes GetValue(0) throw,
                ' and the catches below record that in Request.Exception.
                Objreader.Read()
                ' A database NULL comes back as DBNull.Value, not Nothing.
                OraScalar.ReturnedScalar = Objreader.GetValue(0)
                Objreader.Close()
            ElseIf DbType = DatabaseType.eSqlServer Then
                Dim Objreader As SqlClient.SqlDataReader = Command.ExecuteReader
                Objreader.Read()
                OraScalar.ReturnedScalar = Objreader.GetValue(0)
                Objreader.Close()
            End If
            If Request.Transactional = True Then tranORA.Commit()
            Return OraScalar
        Catch ex As OracleClient.OracleException
            Debug.WriteLine(ex.Message)
            ' After the rollback, execution leaves the Try without reaching a Return, so the
            ' function yields Nothing.
            Request.Exception = ex
            'Clean up an close
            If Request.Transactional = True Then tranORA.Rollback()
        Catch ex1 As SqlClient.SqlException
            Debug.WriteLine(ex1.Message)
            Request.Exception = ex1
            'Clean up an close
            If Request.Transactional = True Then tranORA.Rollback()
        Catch ex2 As Exception
            Debug.WriteLine(ex2.Message)
            Request.Exception = ex2
            'Clean up an close
            If Request.Transactional = True Then tranORA.Rollback()
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of CommitExecution. It rolls back only when the shared flag is "Y" and then
    ''' resets it to "N", which lets the ExecuteDataSet catches call it whether or not a transaction
    ''' is open.
    ''' </summary>
    Public Overrides Sub RollBackExecution()
        If Transactional = "Y" Then
            tranORA.Rollback()
            Transactional = "N"
        End If
        Me.Finalize()
    End Sub
    ''' <summary>
    ''' Besides the garbage collector, CommitExecution and RollBackExecution call this directly.
    ''' </summary>
    Protected Overrides Sub Finalize()
        MyBase.Finalize()

    End Sub

End Class
