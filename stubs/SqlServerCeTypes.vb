' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: the SQL CE types and how their
' values are kept in SQLite. Written for this project (not the vendor's code).
' Storage: uniqueidentifier as upper-case text, datetime as 'yyyy-MM-dd HH:mm:ss' text, bit as 0/1.
' The types are those the program's tables declare, and float (what SUM and ROUND give over real).

Imports System.Globalization

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeTypes
        Private Sub New()
        End Sub

        Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss"

        ''' <summary>SQL CE's type name for a declared SQLite column type ("national character varying (40)"
        ''' gives "nvarchar", "uniqueidentifier ROWGUIDCOL" gives "uniqueidentifier"); "" when unknown.</summary>
        Public Shared Function CeTypeOfDeclared(ByVal declared As String) As String
            ' Only eight declared types are recognised here; bigint, tinyint, float, nchar, ntext,
            ' money, numeric, varbinary and the other types that SQL Server Compact supports all
            ' give "".
            Dim d As String = If(declared, "").Trim().ToLowerInvariant()
            If d.StartsWith("national character varying") Then Return "nvarchar"
            If d.StartsWith("uniqueidentifier") Then Return "uniqueidentifier"
            If d.StartsWith("bit") Then Return "bit"
            If d.StartsWith("datetime") Then Return "datetime"
            If d.StartsWith("real") Then Return "real"
            If d.StartsWith("smallint") Then Return "smallint"
            If d.StartsWith("int") Then Return "int"
            If d.StartsWith("image") Then Return "image"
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
                Case "nvarchar" : Return If(declaredSize > 0, declaredSize, 4000)
                Case "image" : Return 1073741823
                Case "uniqueidentifier" : Return 16
                Case "bit" : Return 1
                Case "smallint" : Return 2
                Case "int", "real" : Return 4
                Case "float", "datetime" : Return 8
                Case Else : Return -1
            End Select
        End Function

        Public Shared Function ClrTypeOf(ByVal ceType As String) As Type
            ' Any type name outside the eight, bigint included, gives String in this stub, while
            ' SQL Server Compact reads a bigint column as Int64.
            Select Case ceType
                Case "uniqueidentifier" : Return GetType(Guid)
                Case "bit" : Return GetType(Boolean)
                Case "datetime" : Return GetType(Date)
                Case "real" : Return GetType(Single)
                Case "float" : Return GetType(Double)
                Case "int" : Return GetType(Integer)
                Case "smallint" : Return GetType(Short)
                Case "image" : Return GetType(Byte())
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
                Case "image" : Return SqlDbType.Image
                Case Else : Return SqlDbType.NVarChar
            End Select
        End Function

        Public Shared Function DbTypeOf(ByVal t As SqlDbType) As DbType
            ' SqlDbType.BigInt, TinyInt, Decimal, Money and every other unlisted type give
            ' DbType.String in this stub, while SqlParameter maps them to Int64, Byte, Decimal and
            ' Currency.
            Select Case t
                Case SqlDbType.UniqueIdentifier : Return DbType.Guid
                Case SqlDbType.Bit : Return DbType.Boolean
                Case SqlDbType.DateTime : Return DbType.DateTime
                Case SqlDbType.Real : Return DbType.Single
                Case SqlDbType.Float : Return DbType.Double
                Case SqlDbType.Int : Return DbType.Int32
                Case SqlDbType.SmallInt : Return DbType.Int16
                Case SqlDbType.Image : Return DbType.Binary
                Case Else : Return DbType.String
            End Select
        End Function

        Public Shared Function SqlDbTypeOf(ByVal t As DbType) As SqlDbType
            ' DbType.Int64, Byte, Decimal, Currency and every other unlisted type give NVarChar in
            ' this stub, while SqlParameter maps them to BigInt, TinyInt, Decimal and Money.
            Select Case t
                Case DbType.Guid : Return SqlDbType.UniqueIdentifier
                Case DbType.Boolean : Return SqlDbType.Bit
                Case DbType.DateTime : Return SqlDbType.DateTime
                Case DbType.Single : Return SqlDbType.Real
                Case DbType.Double : Return SqlDbType.Float
                Case DbType.Int32 : Return SqlDbType.Int
                Case DbType.Int16 : Return SqlDbType.SmallInt
                Case DbType.Binary : Return SqlDbType.Image
                Case Else : Return SqlDbType.NVarChar
            End Select
        End Function

        ''' <summary>A GUID's stored form: upper case, no braces.</summary>
        Public Shared Function GuidText(ByVal g As Guid) As String
            Return g.ToString("D").ToUpperInvariant()
        End Function

        ''' <summary>The stored form, the date the program writes (MM-dd-yyyy) and the time it writes (H:m).</summary>
        Private Shared ReadOnly DateFormats As String() = {DateFormat, "M-d-yyyy", "H:m"}

        ''' <summary>Reads a date or time written the ways the program writes them (month first); a time
        ''' alone falls on 1900-01-01, as in SQL Server.</summary>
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
        ''' ("" when the column is unknown).</summary>
        Public Shared Function ToStorage(ByVal v As Object, ByVal targetType As String) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Dim target As String = If(targetType, "")
            If TypeOf v Is Guid Then Return GuidText(DirectCast(v, Guid))
            If TypeOf v Is Date Then Return DateText(DirectCast(v, Date))
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), 1L, 0L)
            If TypeOf v Is Byte() Then Return v
            If TypeOf v Is Single Then v = Double.Parse(CSng(v).ToString("R", CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
            If TypeOf v Is String Then
                Dim s As String = DirectCast(v, String)
                If target = "uniqueidentifier" Then
                    Dim g As Guid
                    If Guid.TryParse(s.Trim(), g) Then Return GuidText(g)
                End If
                Return s
            End If
            ' Numbers
            If target = "bit" Then Return If(CDbl(v) <> 0, 1L, 0L)
            If TypeOf v Is Double Then
                If target = "int" OrElse target = "smallint" Then Return CLng(Math.Round(CDbl(v)))
                Return v
            End If
            If TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then
                If target = "real" Then Return CDbl(v)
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
                            Return Val(v) <> 0
                        End If
                        Return CDbl(v) <> 0
                    Case "datetime"
                        If TypeOf v Is Date Then Return v
                        Dim d As Date
                        If TryParseDate(v.ToString(), d) Then Return d
                        Return Date.Parse(v.ToString(), CultureInfo.InvariantCulture)
                    Case "real" : Return CSng(Number(v))
                    Case "float" : Return Number(v)
                    Case "int" : Return CInt(Number(v))
                    Case "smallint" : Return CShort(Number(v))
                    Case "image"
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
