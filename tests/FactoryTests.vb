''' <summary>
''' Drives DBOraFactory with DBRequest objects. BeginExecution opens a shared transaction that
''' CommitExecution or RollBackExecution ends, and the Execute methods return wrapped data sets,
''' scalars and readers. Stored procedure output parameters are written back into the request. Some
''' failures come back on the request's Exception and others are raised, while F2Help.CommandExecute
''' and NstSave show theirs in a message box. The constructor calls Database.Open so the connections
''' exist first.
''' </summary>
Public Class FactoryTests
    Public Sub New()
        Database.Open()
    End Sub

    Private Shared Function Request(ByVal sql As String, Optional ByVal type As CommandType = CommandType.Text) As DBRequest
        Return New DBRequest With {.Command = sql, .CommandType = type, .Role = DBRequest.UserRole.Admin}
    End Function

    Private Shared Sub AddParameter(ByVal req As DBRequest, ByVal name As String, ByVal value As Object, Optional ByVal type As DBRequest.DtType = 0, Optional ByVal size As Integer = 0)
        Dim p As New DBRequest.Parameter With {.ParamName = name, .ParamValue = value, .ParamType = type, .ParamSize = size}
        ' A Nothing value makes the parameter an output, so outputs are added with a type and, for
        ' text, a size.
        p.ParamDirection = If(value Is Nothing, ParameterDirection.Output, ParameterDirection.Input)
        req.Parameters.Add(p)
    End Sub

    <Fact>
    Public Sub TransactionsCommitOrUndo()
        Dim factory As New DBOraFactory
        factory.BeginExecution("Y")
        factory.ExecuteNonQuery(Request("insert into cd_dcd values (80, 1, 'kept')"))
        factory.CommitExecution()
        ' The "N" insert of cd 3 is kept as well, and only the rolled-back "Y" insert of cd 2 is
        ' lost, so two typ 80 rows remain.
        factory.BeginExecution("N")
        factory.ExecuteNonQuery(Request("insert into cd_dcd values (80, 3, 'plain')"))
        factory.CommitExecution()
        factory.BeginExecution("Y")
        factory.ExecuteNonQuery(Request("insert into cd_dcd values (80, 2, 'undone')"))
        factory.RollBackExecution()
        Assert.Equal("2", GetFieldValue("select count(*) from cd_dcd where typ = 80"))
        Assert.Equal("kept", GetDcd("dcd", "cd_dcd", "typ = 80"))
    End Sub

    <Fact>
    Public Sub StoredProcedureOutputsAndRowCountComeBack()
        Dim req As DBRequest = Request("PKGTEST.SETDESC", CommandType.StoredProcedure)
        AddParameter(req, "grp", "PKG")
        AddParameter(req, "desc", "same")
        AddParameter(req, "count", Nothing, DBRequest.DtType.Number)
        AddParameter(req, "first", Nothing, DBRequest.DtType.Varchar, 100)
        Dim factory As New DBOraFactory
        factory.ExecuteNonQuery(req)
        ' The procedure touches both PKG rows, so AffectedRecords is 2. Afterwards Parameters
        ' holds only the two outputs, read at positions 1 and 2, and the inputs are gone.
        Assert.Equal(2, req.AffectedRecords)
        Assert.Equal(2, req.Parameters.Count)
        Assert.Equal("count", req.Parameters(1).ParamName)
        ' The Number output comes back as a numeric value equal to 2.
        Assert.Equal(2.0, CDbl(req.Parameters(1).ParamValue))
        Assert.Equal("first", req.Parameters(2).ParamName)
        Assert.Equal("same", req.Parameters(2).ParamValue)
        req = Request("PKGTEST.SETDESC", CommandType.StoredProcedure)
        AddParameter(req, "grp", "PKG")
        AddParameter(req, "desc", "other")
        AddParameter(req, "count", Nothing, DBRequest.DtType.Number)
        AddParameter(req, "first", Nothing, DBRequest.DtType.Varchar, 100)
        ' ExecuteDataSet also writes the outputs back, and "first" now reads the newly set
        ' "other".
        factory.ExecuteDataSet(req)
        Assert.Equal("count 2 first other", req.Parameters(1).ParamName & " " & req.Parameters(1).ParamValue & " " & req.Parameters(2).ParamName & " " & req.Parameters(2).ParamValue)
    End Sub

    <Fact>
    Public Sub DataSetScalarAndReaderRequests()
        Dim factory As New DBOraFactory
        Dim req As DBRequest = Request("select code, codedesc from codedtl where grpcode = @grp order by code")
        AddParameter(req, "grp", "SEX")
        Dim result As DBDataSet = factory.ExecuteDataSet(req)
        Assert.Equal("Female", result.ReturnedDataSet.Tables(0).Rows(0)("codedesc"))

        Dim scalar As DBRequest = Request("select codedesc from codedtl where code = @code")
        ' The name is given with "@" here and without it for "grp" above, and both forms bind.
        AddParameter(scalar, "@code", "M")
        Assert.Equal("Male", factory.ExecuteScalar(scalar).ReturnedScalar)
        scalar.Transactional = True
        ' Turning Transactional on, or naming the Pharma database, returns the same value.
        Assert.Equal("Male", factory.ExecuteScalar(scalar).ReturnedScalar)
        Assert.Equal("Male", factory.ExecuteScalar(scalar, Databases.Pharma).ReturnedScalar)
        Assert.Null(scalar.Exception)
        Dim requests As New colDBRequest
        ' colDBRequest.Add returns each request's zero-based position.
        Assert.Equal({0, 1}, {requests.Add(req), requests.Add(scalar)})

        Dim reader As DBDataReader = factory.ExecuteDataReader(Request("select codedesc from codedtl where grpcode = 'SEX' order by code"))
        Assert.True(reader.ReturnedDataReader.Read())
        Assert.Equal("Female", reader.ReturnedDataReader(0))
        ' The caller owns the returned reader and closes it.
        reader.ReturnedDataReader.Close()
    End Sub

    <Fact>
    Public Sub FailedRequestsLeaveNoTransactionBehind()
        Dim factory As New DBOraFactory
        Dim missing As DBRequest = Request("select codedesc from codedtl where code = 'none'")
        ' A query with no row makes ExecuteScalar return Nothing and record an Exception on the
        ' request instead of throwing, with or without Transactional.
        Assert.Null(factory.ExecuteScalar(missing))
        Assert.NotNull(missing.Exception)
        missing = Request("select codedesc from codedtl where code = 'none'")
        missing.Transactional = True
        Assert.Null(factory.ExecuteScalar(missing))
        Assert.NotNull(missing.Exception)
        ' ExecuteDataReader throws a plain Exception whose message carries the server's text.
        Dim ex = Assert.Throws(Of Exception)(Function() factory.ExecuteDataReader(Request("select nosuchcolumn from codedtl")))
        Assert.Contains("nosuchcolumn", ex.Message)
        factory.BeginExecution("Y")
        ' A failure inside an open transaction throws too, and the rollback after it must still
        ' succeed so no transaction stays open.
        Assert.Throws(Of Exception)(Function() factory.ExecuteDataSet(Request("select nosuchcolumn from codedtl")))
        factory.RollBackExecution()
        ' CommandExecute shows a failing statement's server error in exactly one box instead of
        ' throwing, and a good statement shows none.
        Dim boxes = Dialogs.Answer(Sub() F2Help.CommandExecute("insert into nosuchtable values (1)", "txt"))
        Assert.Contains("nosuchtable", boxes.Single().Text)
        Assert.Empty(Dialogs.Answer(Sub() F2Help.CommandExecute("insert into cd_dcd values (82, 1, 'kept')", "txt")))
        Assert.Equal("kept", GetDcd("dcd", "cd_dcd", "typ = 82"))
    End Sub

    <Fact>
    Public Sub CommandExecuteAndNstSaveRunInTheirTransaction()
        F2Help.CommandExecute("update codedtl set codedesc = 'B positive' where grpcode = 'BLOOD'", "txt")
        Assert.Equal("B positive", GetDcd("BLOOD", "A"))
        NstSave(8, 81, 500, 70, 1234, 55, 99)
        ' NstSave sets status 5 for req_no 70 and stores the fifth, sixth and seventh arguments as
        ' VoucherNo 1234, RefNo 55 and LabRefNo 99.
        Assert.Equal("5 99 1234 55", GetFieldValue("select ord_status || ' ' || LabRefNo || ' ' || VoucherNo || ' ' || RefNo from nst_tst_ord_det where req_no = 70"))
        ' With the table renamed, NstSave reports the missing table in a single box, and Finally
        ' renames it back for later tests.
        F2Help.ExecuteQuery("alter table nst_tst_ord_det rename to nst_tst_ord_gone")
        Try
            Assert.Contains("nst_tst_ord_det", Dialogs.Answer(Sub() NstSave(8, 81, 500, 70, 1, 1, 1)).Single().Text)
        Finally
            F2Help.ExecuteQuery("alter table nst_tst_ord_gone rename to nst_tst_ord_det")
        End Try
    End Sub
End Class
