''' <summary>
''' The requests a database factory serves. DBOraFactory is the one the library has; each result
''' comes back in one of the holders below.
''' </summary>
Public MustInherit Class DBAbstractFactory
    Public MustOverride Sub BeginExecution(ByVal strTransaction As String, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital)
    Public MustOverride Sub CommitExecution()
    Public MustOverride Sub RollBackExecution()
    Public MustOverride Function ExecuteDataReader(ByRef Request As DBRequest, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital) As DBDataReader
    Public MustOverride Function ExecuteDataSet(ByRef Request As DBRequest, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital) As DBDataSet
    Public MustOverride Function ExecuteNonQuery(ByRef Request As DBRequest, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital) As DBNonQuery
    Public MustOverride Function ExecuteScalar(ByRef Request As DBRequest, Optional ByVal ForDB As GeneralModule.Databases = GeneralModule.Databases.Hospital) As DBScalar
End Class

Public Class DBDataReader
    Public Property ReturnedDataReader As IDataReader
End Class

Public Class DBOraDataReader
    Inherits DBDataReader
End Class

Public Class DBDataSet
    Public Property ReturnedDataSet As New DataSet
End Class

Public Class DBOraDataSet
    Inherits DBDataSet
End Class

''' <summary>
''' ExecuteNonQuery hands its count back through Request.AffectedRecords.
''' </summary>
Public Class DBNonQuery
End Class

Public Class DBScalar
    Public Property ReturnedScalar As Object
End Class

Public Class DBOraScalar
    Inherits DBScalar
End Class
