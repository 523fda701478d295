' Stands in for RemObjects Data Abstract here: the binary data streamer that writes the rows of a
' data reader (or a DataTable) into a Binary, with the field names and types ahead of them, and reads
' such a Binary back into a DataTable; the remote data adapter's settings; the schema derived from a
' data reader. Only the members the programs call.
Imports System.ComponentModel
Imports System.IO

Namespace RemObjects.DataAbstract

    Public Class DAException
        Inherits Exception

        Public Sub New(aMessage As String)
            MyBase.New(aMessage)
        End Sub
    End Class

    <Flags>
    Public Enum StreamerInitialization
        Write = 1
        Specialized = 2
    End Enum

#Region " Data streamers "

    Public MustInherit Class DataStreamer
        Inherits Component

        Public MustOverride Sub InitializeStreamer(aStream As Stream, aMode As StreamerInitialization)
        Public MustOverride Sub WriteDataReader(aReader As IDataReader, aSchema As Schema.SchemaDataTable, aMaxRecords As Integer, aWriteSchema As Boolean)
        Public MustOverride Sub FinalizeStreamer()
        Public MustOverride Sub ReadDataTable(aStream As Stream, aTableName As String, aTable As DataTable, aApplySchema As Boolean, aApplyData As Boolean)
    End Class

    ''' <summary>
    ''' Layout: table name, field count, each field's name and type, then each row as a True flag
    ''' followed by its values (a presence flag and the value), and a closing False.
    ''' </summary>
    Public Class Bin2DataStreamer
        Inherits DataStreamer

        ''' <summary>
        ''' The bytes follow only the layout described above, not Data Abstract's own Bin2 format. A
        ''' stream written by the real Bin2 streamer cannot be read here, and the reverse holds too.
        ''' </summary>
        Private FWriter As BinaryWriter
        Private FStream As Stream

        Public Sub New()
        End Sub

        Public Sub New(aContainer As IContainer)
            aContainer.Add(Me)
        End Sub

        Public Property SendReducedDelta As Boolean

        Public Overrides Sub InitializeStreamer(aStream As Stream, aMode As StreamerInitialization)
            ' aMode is ignored. The stream is always wrapped for writing, and reading goes through
            ' ReadDataTable on the stream it is given.
            FStream = aStream
            FWriter = New BinaryWriter(aStream, Text.Encoding.UTF8, True)
        End Sub

        Public Overrides Sub WriteDataReader(aReader As IDataReader, aSchema As Schema.SchemaDataTable, aMaxRecords As Integer, aWriteSchema As Boolean)
            ' aWriteSchema is ignored: the field names and types are always written ahead of the
            ' rows.
            Dim lTypes As Type() = aSchema.FieldTypes
            FWriter.Write(aSchema.Name)
            FWriter.Write(lTypes.Length)
            For i As Integer = 0 To lTypes.Length - 1
                FWriter.Write(aSchema.FieldNames(i))
                FWriter.Write(lTypes(i).FullName)
            Next
            Dim lCount As Integer = 0
            While (aMaxRecords < 0 OrElse lCount < aMaxRecords) AndAlso aReader.Read()
                FWriter.Write(True)
                For i As Integer = 0 To lTypes.Length - 1
                    WriteField(If(aReader.IsDBNull(i), Nothing, aReader.GetValue(i)), lTypes(i))
                Next
                lCount += 1
            End While
            FWriter.Write(False)
        End Sub

        Public Overrides Sub FinalizeStreamer()
            FWriter.Flush()
            FStream.Position = 0
            FWriter = Nothing
            FStream = Nothing
        End Sub

        Private Sub WriteField(aValue As Object, aType As Type)
            FWriter.Write(aValue IsNot Nothing)
            If aValue Is Nothing Then Return
            Select Case Type.GetTypeCode(aType)
                Case TypeCode.Boolean : FWriter.Write(CBool(aValue))
                Case TypeCode.Byte : FWriter.Write(CByte(aValue))
                Case TypeCode.Int16 : FWriter.Write(CShort(aValue))
                Case TypeCode.Int32 : FWriter.Write(CInt(aValue))
                Case TypeCode.Int64 : FWriter.Write(CLng(aValue))
                Case TypeCode.Single : FWriter.Write(CSng(aValue))
                Case TypeCode.Double : FWriter.Write(CDbl(aValue))
                Case TypeCode.Decimal : FWriter.Write(CDec(aValue))
                Case TypeCode.DateTime : FWriter.Write(CDate(aValue).ToBinary())
                Case Else
                    If aType Is GetType(Byte()) Then
                        Dim lBytes As Byte() = DirectCast(aValue, Byte())
                        FWriter.Write(lBytes.Length)
                        FWriter.Write(lBytes)
                    Else
                        FWriter.Write(aValue.ToString())
                    End If
            End Select
        End Sub

        Private Shared Function ReadField(aReader As BinaryReader, aType As Type) As Object
            If Not aReader.ReadBoolean() Then Return DBNull.Value
            Select Case Type.GetTypeCode(aType)
                Case TypeCode.Boolean : Return aReader.ReadBoolean()
                Case TypeCode.Byte : Return aReader.ReadByte()
                Case TypeCode.Int16 : Return aReader.ReadInt16()
                Case TypeCode.Int32 : Return aReader.ReadInt32()
                Case TypeCode.Int64 : Return aReader.ReadInt64()
                Case TypeCode.Single : Return aReader.ReadSingle()
                Case TypeCode.Double : Return aReader.ReadDouble()
                Case TypeCode.Decimal : Return aReader.ReadDecimal()
                Case TypeCode.DateTime : Return DateTime.FromBinary(aReader.ReadInt64())
                Case Else
                    If aType Is GetType(Byte()) Then Return aReader.ReadBytes(aReader.ReadInt32())
                    If aType Is GetType(Guid) Then Return New Guid(aReader.ReadString())
                    Return aReader.ReadString()
            End Select
        End Function

        ''' <summary>Reads the table written by WriteDataReader into aTable (columns and/or rows).</summary>
        Public Overrides Sub ReadDataTable(aStream As Stream, aTableName As String, aTable As DataTable, aApplySchema As Boolean, aApplyData As Boolean)
            ' The stream is read from its start and holds exactly one table, so asking for any
            ' other name throws. Data Abstract streams can carry several tables one after another.
            aStream.Position = 0
            Dim lReader As New BinaryReader(aStream, Text.Encoding.UTF8, True)
            Dim lName As String = lReader.ReadString()
            If Not String.Equals(lName, aTableName, StringComparison.OrdinalIgnoreCase) Then
                Throw New DAException(String.Format("Table ""{0}"" was not found in the stream.", aTableName))
            End If
            Dim lTypes(lReader.ReadInt32() - 1) As Type
            For i As Integer = 0 To lTypes.Length - 1
                Dim lFieldName As String = lReader.ReadString()
                lTypes(i) = If(Type.GetType(lReader.ReadString()), GetType(String))
                If aApplySchema AndAlso Not aTable.Columns.Contains(lFieldName) Then aTable.Columns.Add(lFieldName, lTypes(i))
            Next
            If aApplySchema AndAlso String.IsNullOrEmpty(aTable.TableName) Then aTable.TableName = lName
            aTable.BeginLoadData()
            While lReader.ReadBoolean()
                Dim lValues(lTypes.Length - 1) As Object
                For i As Integer = 0 To lTypes.Length - 1
                    lValues(i) = ReadField(lReader, lTypes(i))
                Next
                If aApplyData Then aTable.LoadDataRow(lValues, True)
            End While
            aTable.EndLoadData()
        End Sub
    End Class

#End Region

#Region " Remote data adapter "

    Public Class RemoteCallParameter
        Public Property Name As String
        Public Property DataType As String
        Public Property Direction As SDK.ParameterDirection
    End Class

    Public Class RemoteCallParameterCollection
        Inherits List(Of RemoteCallParameter)

        Public Overloads Sub Add(aName As String, aDataType As String, aDirection As SDK.ParameterDirection)
            Add(New RemoteCallParameter With {.Name = aName, .DataType = aDataType, .Direction = aDirection})
        End Sub
    End Class

    ''' <summary>The name and parameters of one remote method the adapter calls.</summary>
    Public Class RemoteAdapterCall
        Public Property MethodName As String
        Public ReadOnly Property Parameters As New RemoteCallParameterCollection()
        Public Property OutgoingTableNamesParameter As String
        Public Property IncomingDataParameter As String
        Public Property OutgoingDeltaParameter As String
        Public Property IncomingDeltaParameter As String
        Public Property IncomingSchemaParameter As String
    End Class

    Public Class RemoteDataAdapter
        Inherits Component
        Implements ISupportInitialize

        ''' <summary>
        ''' The adapter only holds its settings here. It never calls the remote service to fetch or
        ''' update data, as Data Abstract's adapter does.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(aContainer As IContainer)
            aContainer.Add(Me)
        End Sub

        Public ReadOnly Property DataRequestCall As New RemoteAdapterCall()
        Public ReadOnly Property DataUpdateCall As New RemoteAdapterCall()
        Public ReadOnly Property SchemaCall As New RemoteAdapterCall()
        Public Property DataStreamer As DataStreamer
        Public Property RemoteService As SDK.RemoteService
        Public Property DynamicSelect As Boolean
        Public Property LoginString As String
        Public Property UserName As String
        Public Property Password As String
        Public Property TargetUrl As String
        Public Property ScriptProvider As Object

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

#End Region

End Namespace

Namespace RemObjects.DataAbstract.Schema

    ''' <summary>Names and .NET types of the fields of a result.</summary>
    Public Class SchemaDataTable
        Public Property Name As String
        Public Property FieldNames As String()
        Public Property FieldTypes As Type()
    End Class

    Public Class Schema
        ''' <summary>Field types the streamer carries as they are; any other type travels as text.</summary>
        Private Shared ReadOnly FStreamedTypes As Type() = {GetType(Boolean), GetType(Byte), GetType(Short), GetType(Integer), GetType(Long), GetType(Single),
            GetType(Double), GetType(Decimal), GetType(DateTime), GetType(String), GetType(Guid), GetType(Byte())}

        Public Shared Function DeriveDataReaderSchema(aReader As IDataReader, aName As String) As SchemaDataTable
            Dim lTable As New SchemaDataTable With {.Name = aName}
            lTable.FieldNames = New String(aReader.FieldCount - 1) {}
            lTable.FieldTypes = New Type(aReader.FieldCount - 1) {}
            For i As Integer = 0 To aReader.FieldCount - 1
                lTable.FieldNames(i) = aReader.GetName(i)
                Dim lType As Type = aReader.GetFieldType(i)
                lTable.FieldTypes(i) = If(Array.IndexOf(FStreamedTypes, lType) >= 0, lType, GetType(String))
            Next
            Return lTable
        End Function
    End Class

End Namespace

Namespace RemObjects.Common.Collections

    Public Class NamedObject
        Public Property Name As String
    End Class

End Namespace
