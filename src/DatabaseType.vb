''' <summary>
''' The values of Main.DbType, as DBOraFactory reads them.
''' </summary>
Public Enum DatabaseType
    eOracle = 1
    eSqlServer = 2
End Enum
