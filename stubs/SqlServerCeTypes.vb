' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: the SQL CE types and how their
' values are kept in SQLite. Written for this project (not the vendor's code).
' Storage: uniqueidentifier as upper-case text, datetime as 'yyyy-MM-dd HH:mm:ss' text, bit as 0/1.

Imports System.Globalization

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeTypes
        Private Sub New()
        End Sub

        Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss"

        ''' <summary>SQL CE's type name for a declared SQLite column type ("national character varying (40)"
        ''' gives "nvarchar", "uniqueidentifier ROWGUIDCOL" gives "uniqueidentifier"); "" when unknown.</summary>
        Public Shared Function CeTypeOfDeclared(ByVal declared As String) As String
            Dim d As String = If(declared, "").Trim().ToLowerInvariant()
            If d = "" Then Return ""
            Dim p As Integer = d.IndexOf("("c)
            If p >= 0 Then d = d.Substring(0, p).Trim()
            d = Text.RegularExpressions.Regex.Replace(d, "\s+", " ")
            If d.StartsWith("national character varying") OrElse d.StartsWith("national char varying") OrElse
               d.StartsWith("nvarchar") OrElse d.StartsWith("varchar") OrElse d.StartsWith("character varying") OrElse
               d.StartsWith("text") Then Return "nvarchar"
            If d.StartsWith("national character") OrElse d.StartsWith("national char") OrElse d.StartsWith("nchar") OrElse
               d.StartsWith("char") Then Return "nchar"
            If d.StartsWith("ntext") OrElse d.StartsWith("national text") Then Return "ntext"
            If d.StartsWith("uniqueidentifier") Then Return "uniqueidentifier"
            If d.StartsWith("bit") Then Return "bit"
            If d.StartsWith("datetime") OrElse d.StartsWith("smalldatetime") OrElse d = "date" Then Return "datetime"
            If d.StartsWith("real") Then Return "real"
            If d.StartsWith("float") OrElse d.StartsWith("double") Then Return "float"
            If d.StartsWith("smallint") Then Return "smallint"
            If d.StartsWith("tinyint") Then Return "tinyint"
            If d.StartsWith("bigint") Then Return "bigint"
            If d.StartsWith("int") Then Return "int"
            If d.StartsWith("image") OrElse d.StartsWith("blob") Then Return "image"
            If d.StartsWith("varbinary") OrElse d.StartsWith("binary varying") Then Return "varbinary"
            If d.StartsWith("binary") Then Return "binary"
            If d.StartsWith("money") Then Return "money"
            If d.StartsWith("numeric") OrElse d.StartsWith("decimal") OrElse d.StartsWith("dec") Then Return "numeric"
            Return ""
        End Function

        ''' <summary>The type of an expression's value when nothing else tells it.</summary>
        Public Shared Function CeTypeOfValue(ByVal v As Object) As String
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return "int"
            If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return "float"
            If TypeOf v Is Byte() Then Return "image"
            If TypeOf v Is Boolean Then Return "bit"
            If TypeOf v Is Date Then Return "datetime"
            If TypeOf v Is Guid Then Return "uniqueidentifier"
            Return "nvarchar"
        End Function

        ''' <summary>Column size as GetSchemaTable gives it (bytes, or characters for text).</summary>
        Public Shared Function SizeOf(ByVal ceType As String, ByVal declaredSize As Integer) As Integer
            Select Case ceType
                Case "nvarchar", "nchar" : Return If(declaredSize > 0, declaredSize, 4000)
                Case "ntext" : Return 536870911
                Case "image" : Return 1073741823
                Case "varbinary", "binary" : Return If(declaredSize > 0, declaredSize, 8000)
                Case "uniqueidentifier" : Return 16
                Case "bit", "tinyint" : Return 1
                Case "smallint" : Return 2
                Case "int", "real" : Return 4
                Case "bigint", "float", "datetime", "money" : Return 8
                Case "numeric" : Return 19
                Case Else : Return -1
            End Select
        End Function

        Public Shared Function ClrTypeOf(ByVal ceType As String) As Type
            Select Case ceType
                Case "uniqueidentifier" : Return GetType(Guid)
                Case "bit" : Return GetType(Boolean)
                Case "datetime" : Return GetType(Date)
                Case "real" : Return GetType(Single)
                Case "float" : Return GetType(Double)
                Case "int" : Return GetType(Integer)
                Case "smallint" : Return GetType(Short)
                Case "tinyint" : Return GetType(Byte)
                Case "bigint" : Return GetType(Long)
                Case "image", "varbinary", "binary" : Return GetType(Byte())
                Case "numeric", "money" : Return GetType(Decimal)
                Case Else : Return GetType(String)
            End Select
        End Function

        Public Shared Function SqlDbTypeOfCe(ByVal ceType As String) As SqlDbType
            Select Case ceType
                Case "uniqueidentifier" : Return SqlDbType.UniqueIdentifier
                Case "bit" : Return SqlDbType.Bit
                Case "datetime" : Return SqlDbType.DateTime
                Case "real" : Return SqlDbType.Real
                Case "float" : Return SqlDbType.Float
                Case "int" : Return SqlDbType.Int
                Case "smallint" : Return SqlDbType.SmallInt
                Case "tinyint" : Return SqlDbType.TinyInt
                Case "bigint" : Return SqlDbType.BigInt
                Case "image" : Return SqlDbType.Image
                Case "varbinary" : Return SqlDbType.VarBinary
                Case "binary" : Return SqlDbType.Binary
                Case "numeric" : Return SqlDbType.Decimal
                Case "money" : Return SqlDbType.Money
                Case "nchar" : Return SqlDbType.NChar
                Case "ntext" : Return SqlDbType.NText
                Case Else : Return SqlDbType.NVarChar
            End Select
        End Function

        Public Shared Function CeTypeOf(ByVal t As SqlDbType) As String
            Select Case t
                Case SqlDbType.UniqueIdentifier : Return "uniqueidentifier"
                Case SqlDbType.Bit : Return "bit"
                Case SqlDbType.DateTime, SqlDbType.SmallDateTime, SqlDbType.Date, SqlDbType.DateTime2 : Return "datetime"
                Case SqlDbType.Real : Return "real"
                Case SqlDbType.Float : Return "float"
                Case SqlDbType.Int : Return "int"
                Case SqlDbType.SmallInt : Return "smallint"
                Case SqlDbType.TinyInt : Return "tinyint"
                Case SqlDbType.BigInt : Return "bigint"
                Case SqlDbType.Image : Return "image"
                Case SqlDbType.VarBinary, SqlDbType.Binary, SqlDbType.Timestamp : Return "varbinary"
                Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney : Return "numeric"
                Case SqlDbType.NText, SqlDbType.Text : Return "ntext"
                Case Else : Return "nvarchar"
            End Select
        End Function

        Public Shared Function DbTypeOf(ByVal t As SqlDbType) As DbType
            Select Case t
                Case SqlDbType.UniqueIdentifier : Return DbType.Guid
                Case SqlDbType.Bit : Return DbType.Boolean
                Case SqlDbType.DateTime, SqlDbType.SmallDateTime, SqlDbType.Date, SqlDbType.DateTime2 : Return DbType.DateTime
                Case SqlDbType.Real : Return DbType.Single
                Case SqlDbType.Float : Return DbType.Double
                Case SqlDbType.Int : Return DbType.Int32
                Case SqlDbType.SmallInt : Return DbType.Int16
                Case SqlDbType.TinyInt : Return DbType.Byte
                Case SqlDbType.BigInt : Return DbType.Int64
                Case SqlDbType.Image, SqlDbType.VarBinary, SqlDbType.Binary, SqlDbType.Timestamp : Return DbType.Binary
                Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney : Return DbType.Decimal
                Case Else : Return DbType.String
            End Select
        End Function

        Public Shared Function SqlDbTypeOf(ByVal t As DbType) As SqlDbType
            Select Case t
                Case DbType.Guid : Return SqlDbType.UniqueIdentifier
                Case DbType.Boolean : Return SqlDbType.Bit
                Case DbType.DateTime, DbType.Date, DbType.Time, DbType.DateTime2 : Return SqlDbType.DateTime
                Case DbType.Single : Return SqlDbType.Real
                Case DbType.Double : Return SqlDbType.Float
                Case DbType.Int32 : Return SqlDbType.Int
                Case DbType.Int16 : Return SqlDbType.SmallInt
                Case DbType.Byte : Return SqlDbType.TinyInt
                Case DbType.Int64 : Return SqlDbType.BigInt
                Case DbType.Binary : Return SqlDbType.VarBinary
                Case DbType.Decimal, DbType.Currency : Return SqlDbType.Decimal
                Case Else : Return SqlDbType.NVarChar
            End Select
        End Function

        Private Shared ReadOnly GuidPattern As New Text.RegularExpressions.Regex(
            "^\{?[0-9a-fA-F]{8}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{12}\}?$")

        Public Shared Function LooksLikeGuid(ByVal s As String) As Boolean
            Return s IsNot Nothing AndAlso s.Length >= 36 AndAlso s.Length <= 38 AndAlso GuidPattern.IsMatch(s)
        End Function

        ''' <summary>A GUID's stored form: upper case, no braces.</summary>
        Public Shared Function GuidText(ByVal g As Guid) As String
            Return g.ToString("D").ToUpperInvariant()
        End Function

        Private Shared ReadOnly DateFormats As String() = {
            "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF",
            "yyyy-MM-dd H:m", "yyyy-MM-dd H:m:s", "yyyy/MM/dd", "yyyy/MM/dd H:m:s", "yyyyMMdd",
            "M-d-yyyy", "M/d/yyyy", "M.d.yyyy", "M-d-yyyy H:m", "M-d-yyyy H:m:s", "M/d/yyyy H:m", "M/d/yyyy H:m:s",
            "M/d/yyyy h:m:s tt", "M-d-yyyy h:m:s tt", "M/d/yyyy h:m tt",
            "M-d-yy", "M/d/yy",
            "H:m", "H:m:s", "H:m:s.FFF", "h:m tt", "h:m:s tt",
            "MMM d yyyy", "MMM d yyyy h:mmtt", "d MMM yyyy", "d MMM yyyy H:m:s"}

        ''' <summary>Reads a date or time written the ways SQL CE takes them (us_english: month first);
        ''' a time alone falls on 1900-01-01, as in SQL Server.</summary>
        Public Shared Function TryParseDate(ByVal s As String, ByRef d As Date) As Boolean
            If s Is Nothing Then Return False
            Dim t As String = s.Trim()
            If t = "" Then Return False
            If Date.TryParseExact(t, DateFormats, CultureInfo.InvariantCulture,
                                  DateTimeStyles.AllowWhiteSpaces Or DateTimeStyles.NoCurrentDateDefault, d) Then
                If d.Year = 1 Then d = New Date(1900, 1, 1).Add(d.TimeOfDay)
                Return True
            End If
            Return False
        End Function

        ''' <summary>A date's stored form, 'yyyy-MM-dd HH:mm:ss'.</summary>
        Public Shared Function DateText(ByVal d As Date) As String
            Return d.ToString(DateFormat, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The value kept in SQLite for a program value written into a column of type targetType
        ''' ("" when the column is unknown); paramType is the type a parameter was given, if any.</summary>
        Public Shared Function ToStorage(ByVal v As Object, ByVal targetType As String, Optional ByVal paramType As String = "") As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Dim target As String = If(String.IsNullOrEmpty(targetType), If(paramType, ""), targetType)
            If TypeOf v Is Guid Then Return GuidText(DirectCast(v, Guid))
            If TypeOf v Is Date Then Return DateText(DirectCast(v, Date))
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), 1L, 0L)
            If TypeOf v Is Byte() Then Return v
            If TypeOf v Is TimeSpan Then Return DateText(New Date(1900, 1, 1).Add(DirectCast(v, TimeSpan)))
            If TypeOf v Is Char Then v = CStr(v)
            If TypeOf v Is Single Then v = Double.Parse(CSng(v).ToString("R", CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
            If TypeOf v Is Decimal Then v = CDbl(v)
            If TypeOf v Is String Then
                Dim s As String = DirectCast(v, String)
                Select Case target
                    Case "uniqueidentifier"
                        Dim g As Guid
                        If Guid.TryParse(s.Trim(), g) Then Return GuidText(g)
                        Return s
                    Case "datetime"
                        Dim d As Date
                        If s.Trim() = "" Then Return "1900-01-01 00:00:00"
                        If TryParseDate(s, d) Then Return DateText(d)
                        Throw New SqlCeException("There was a syntax error in the date format. [ expression = " & s & " ]", 25933, Nothing)
                    Case "bit"
                        Dim b As Boolean
                        If Boolean.TryParse(s.Trim(), b) Then Return If(b, 1L, 0L)
                        Dim n As Double
                        If Double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return If(n <> 0, 1L, 0L)
                        Return s
                    Case "int", "smallint", "tinyint", "bigint"
                        Dim n As Long
                        If Long.TryParse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then Return n
                        Return s
                    Case "real", "float", "numeric", "money"
                        Dim n As Double
                        If Double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return n
                        Return s
                    Case "nvarchar", "nchar", "ntext"
                        Return s
                    Case Else
                        If LooksLikeGuid(s.Trim()) Then Return GuidText(New Guid(s.Trim()))
                        Return s
                End Select
            End If
            ' Numbers
            If target = "bit" Then Return If(CDbl(v) <> 0, 1L, 0L)
            If TypeOf v Is Double Then
                If target = "int" OrElse target = "smallint" OrElse target = "tinyint" OrElse target = "bigint" Then Return CLng(Math.Round(CDbl(v)))
                Return v
            End If
            If TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse
               TypeOf v Is SByte OrElse TypeOf v Is UShort OrElse TypeOf v Is UInteger OrElse TypeOf v Is ULong Then
                If target = "real" OrElse target = "float" OrElse target = "numeric" OrElse target = "money" Then Return CDbl(v)
                Return CLng(v)
            End If
            Return v.ToString()
        End Function

        ''' <summary>A value read from SQLite, given back as SQL CE gives a value of ceType.</summary>
        Public Shared Function FromStorage(ByVal v As Object, ByVal ceType As String) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Try
                Select Case ceType
                    Case "uniqueidentifier"
                        If TypeOf v Is Guid Then Return v
                        If TypeOf v Is Byte() AndAlso DirectCast(v, Byte()).Length = 16 Then Return New Guid(DirectCast(v, Byte()))
                        Return New Guid(v.ToString().Trim())
                    Case "bit"
                        If TypeOf v Is Boolean Then Return v
                        If TypeOf v Is String Then
                            Dim b As Boolean
                            If Boolean.TryParse(DirectCast(v, String).Trim(), b) Then Return b
                            Return CDbl(Val(v)) <> 0
                        End If
                        Return CDbl(v) <> 0
                    Case "datetime"
                        If TypeOf v Is Date Then Return v
                        Dim d As Date
                        If TryParseDate(v.ToString(), d) Then Return d
                        Return Date.Parse(v.ToString(), CultureInfo.InvariantCulture)
                    Case "real" : Return CSng(Number(v))
                    Case "float" : Return CDbl(Number(v))
                    Case "int" : Return CInt(Number(v))
                    Case "smallint" : Return CShort(Number(v))
                    Case "tinyint" : Return CByte(Number(v))
                    Case "bigint" : Return CLng(Number(v))
                    Case "numeric", "money" : Return CDec(Number(v))
                    Case "image", "varbinary", "binary"
                        If TypeOf v Is Byte() Then Return v
                        If TypeOf v Is Guid Then Return DirectCast(v, Guid).ToByteArray()
                        Return Text.Encoding.UTF8.GetBytes(v.ToString())
                    Case Else
                        If TypeOf v Is String Then Return v
                        If TypeOf v Is Double Then Return DirectCast(v, Double).ToString(CultureInfo.InvariantCulture)
                        If TypeOf v Is Single Then Return DirectCast(v, Single).ToString(CultureInfo.InvariantCulture)
                        If TypeOf v Is Byte() Then Return Text.Encoding.UTF8.GetString(DirectCast(v, Byte()))
                        Return Convert.ToString(v, CultureInfo.InvariantCulture)
                End Select
            Catch ex As Exception
                Throw New SqlCeException("Data conversion failed. [ Value = " & v.ToString() & ", type = " & ceType & " ]", 25923, ex)
            End Try
        End Function

        Private Shared Function Number(ByVal v As Object) As Double
            If TypeOf v Is String Then
                Dim d As Double
                If Double.TryParse(DirectCast(v, String).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
                Throw New FormatException("Not a number: " & DirectCast(v, String))
            End If
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), 1, 0)
            Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
