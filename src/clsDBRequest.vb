''' <summary>
''' Describes one database command, its inputs and its outcome through plain settable properties;
''' nothing in this class runs the command itself.
''' </summary>
Public Class DBRequest
Private m_lUserRole As UserRole
Private m_lCommandType As System.Data.CommandType
Private m_sCommand As String
''' <summary>
''' Starts at 30, so a request that never sets CommandTimeout still carries a value.
''' </summary>
Private m_sCommandTimeout As Integer = 30
Private m_bTransactional As Boolean
''' <summary>
''' Created with each instance, so Parameters is non-Nothing until a caller assigns Nothing; a VB
''' Collection indexes from 1.
''' </summary>
Private m_colParameters As New Collection
Private m_DataSet As DataSet
Private m_oException As Exception
Private m_Srno As String
Private m_ObjID As String
Private m_iAffectedRecords As Integer

''' <summary>
''' One named argument for Command, with its direction and type kept as text rather than as the
''' Direction and DtType enums.
''' </summary>
Public Class Parameter
Private m_sParamName As String
Private m_sParamValue As Object
Private m_sParamDirection As String
Private m_sParamSize As Integer
Private m_sParamType As String

Public Property ParamName() As String
Get
	Return Me.m_sParamName
End Get
Set(ByVal Value As String)
	Me.m_sParamName = Value
End Set
End Property

Public Property ParamValue() As Object
Get
	Return Me.m_sParamValue
End Get
Set(ByVal Value As Object)
	Me.m_sParamValue = Value
End Set
End Property

Public Property ParamDirection() As String
Get
	Return Me.m_sParamDirection
End Get
Set(ByVal Value As String)
	Me.m_sParamDirection = Value
End Set
End Property

Public Property ParamSize() As Integer
Get
	Return Me.m_sParamSize
End Get
Set(ByVal Value As Integer)
	Me.m_sParamSize = Value
End Set
End Property

Public Property ParamType() As DtType
Get
	' The DtType given is stored in a String field as its number, e.g. OraNumber becomes "13", and
	' converted back on read; because Number, OraNumber and SqlReal all equal 13, the getter
	' cannot tell which name was set.
	Return Me.m_sParamType
End Get
Set(ByVal Value As DtType)
	Me.m_sParamType = Value
End Set
End Property
End Class

Public Enum UserRole
External = 1
Internal = 2
SuperUser = 3
Admin = 4
End Enum

Public Enum Direction
Input = 1
Output = 2
End Enum
    ''' <summary>
    ''' Several names share a value, such as Character, OraChar and SqlChar all at 3, so they
    ''' compare equal and converting a number back to a name picks only one of them.
    ''' </summary>
    Enum DtType
        Character = 3
        Cursor = 5
        DateTime = 6
        Number = 13
        Varchar = 22
        OraBFile = 1
        OraBlob = 2
        OraByte = 23
        OraChar = 3
        OraClob = 4
        OraCursor = 5
        OraDateTime = 6
        OraDouble = 30
        OraFloat = 29
        OraInt16 = 27
        OraInt32 = 28
        OraIntervalDayToSecond = 7
        OraIntervalYearToMonth = 8
        OraLongRaw = 9
        OraLongVarChar = 10
        OraNChar = 11
        OraNClob = 12
        OraNumber = 13
        OraNVarChar = 14
        OraRaw = 15
        OraRowId = 16
        OraSByte = 26
        OraTimestamp = 18
        OraTimestampLocal = 19
        OraTimestampWithTZ = 20
        OraUInt16 = 24
        OraUInt32 = 25
        OraVarChar = 22
        SqlBigInt = 0
        SqlBinary = 1
        SqlBit = 2
        SqlChar = 3
        SqlDateTime = 4
        SqlDecimal = 5
        SqlFloat = 6
        SqlImage = 7
        SQLInt = 8
        SqlMoney = 9
        SqlNChar = 10
        SqlNText = 11
        SqlNVarChar = 12
        SqlReal = 13
        SqlSmallDateTime = 15
        SqlSmallInt = 16
        SqlSmallMoney = 17
        SqlText = 18
        SqlTimestamp = 19
        SqlTinyInt = 20
        SqlUniqueIdentifier = 14
        SqlVarBinary = 21
        SqlVarChar = 22
        SqlVariant = 23
        SqlUdt = 29
    End Enum
Public Property Role() As UserRole
Get
Return Me.m_lUserRole
End Get
Set(ByVal Value As UserRole)
Me.m_lUserRole = Value
End Set
End Property

Public Property CommandType() As CommandType
Get
Return Me.m_lCommandType
End Get
Set(ByVal Value As System.Data.CommandType)
Me.m_lCommandType = Value
End Set
End Property

Public Property Command() As String
Get
Return Me.m_sCommand
End Get
Set(ByVal Value As String)
Me.m_sCommand = Value
End Set
End Property

Public Property CommandTimeout() As Integer
Get
Return Me.m_sCommandTimeout
End Get
Set(ByVal Value As Integer)
Me.m_sCommandTimeout = Value
End Set
End Property

Public Property Parameters() As Collection
Get
Return Me.m_colParameters
End Get
Set(ByVal Value As Collection)
' Assigning a new collection drops any parameters added through the previous one.
Me.m_colParameters = Value
End Set
End Property

Public Property Transactional() As Boolean
Get
Return Me.m_bTransactional
End Get
Set(ByVal Value As Boolean)
Me.m_bTransactional = Value
End Set
End Property

Public Property Exception() As Exception
Get
Return Me.m_oException
End Get
Set(ByVal Value As Exception)
Me.m_oException = Value
End Set
End Property


Public Property ObjID() As String
Get
Return Me.m_ObjID
End Get
Set(ByVal Value As String)
Me.m_ObjID = Value
End Set
End Property
Public Property Srno() As String
Get
Return Me.m_Srno
End Get
Set(ByVal Value As String)
Me.m_Srno = Value
End Set
End Property

''' <summary>
''' Backed by an Integer field, so setting a Long outside the Integer range raises an
''' OverflowException instead of storing the value.
''' </summary>
Public Property AffectedRecords() As Long
Get
Return Me.m_iAffectedRecords
End Get
Set(ByVal Value As Long)
Me.m_iAffectedRecords = Value
End Set
End Property
End Class

''' <summary>
''' An ArrayList whose Add accepts only DBRequest objects.
''' </summary>
Public Class colDBRequest
    Inherits ArrayList
    Public Overloads Overrides Function Add(ByVal value As Object) As Integer
        ' Nothing also fails this test, so Add(Nothing) throws like any other value that is not a
        ' DBRequest; on success the new zero-based index is returned.
        If TypeOf (value) Is DBRequest Then
            Return MyBase.Add(value)
        Else
            Throw New Exception("Invalid Object Cast")
        End If
    End Function
End Class
