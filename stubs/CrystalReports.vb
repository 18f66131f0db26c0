' Plain stand-in for the Crystal Reports engine (not to be had here): a report that holds its
' tables with their logon information and its formula fields, with the members CommonModule calls.
Namespace CrystalDecisions.Shared
    Public Class ConnectionInfo
        Public Property ServerName As String = ""
        Public Property DatabaseName As String = ""
        Public Property UserID As String = ""
        Public Property Password As String = ""
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo
    End Class

    Public Class TableLogOnInfos
        Inherits List(Of TableLogOnInfo)
    End Class
End Namespace

Namespace CrystalDecisions.CrystalReports.Engine
    Public Class Table
        Public Property Name As String = ""
        Public Property Location As String = ""
        Public Property LogOnInfo As New CrystalDecisions.Shared.TableLogOnInfo

        ''' <summary>
        ''' Only stores the info, where the Crystal Reports engine logs the table on to its database
        ''' with it.
        ''' </summary>
        Public Sub ApplyLogOnInfo(ByVal logOnInfo As CrystalDecisions.Shared.TableLogOnInfo)
            Me.LogOnInfo = logOnInfo
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class Tables
        Inherits List(Of Table)

        Public Sub Dispose()
        End Sub
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables
    End Class

    Public Class FormulaFieldDefinition
        Public Property Name As String = ""
        Public Property Text As String = ""
    End Class

    Public Class FormulaFieldDefinitions
        Inherits List(Of FormulaFieldDefinition)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As FormulaFieldDefinition
            Get
                Return Find(Function(f) String.Compare(f.Name, name, True) = 0)
            End Get
        End Property
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
    End Class

    Public Class ReportDocument
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property DataDefinition As New DataDefinition
        Public Property IsClosed As Boolean

        Public Sub Close()
            IsClosed = True
        End Sub

        ''' <summary>
        ''' Frees nothing here, unlike the engine, whose Dispose releases the loaded report.
        ''' </summary>
        Public Sub Dispose()
        End Sub
    End Class
End Namespace
