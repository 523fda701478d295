' Loads a connection settings XML file into two DataTables and can write the same layout back.
' LoadConnectionSettings clears both tables. LoadMaster then fills one ConnectionMaster row from
' the pooling elements under Connections, and LoadDetail adds one ConnectionDetail row per
' Definition element; each loader reads the file anew. CreateXML writes a Connections element
' holding those pooling values and a Definitions list, so a DataSet with tables named as in the
' constructor round-trips through it.
Imports System.IO
Imports System.Text
Imports System.Xml

Public Class SmartDaConnection
    Private FDtMaster As DataTable
    Private FDtConnection As DataTable
    Private FDaConnectionFile As String

    Public Property DaConnectionFile As String
        Get
            Return FDaConnectionFile
        End Get
        Set(ByVal value As String)
            FDaConnectionFile = value
        End Set
    End Property

    Public Property DtMaster As DataTable
        Get
            Return FDtMaster
        End Get
        Set(ByVal value As DataTable)
            FDtMaster = value
        End Set
    End Property

    Public Property DtConnection As DataTable
        Get
            Return FDtConnection
        End Get
        Set(ByVal value As DataTable)
            FDtConnection = value
        End Set
    End Property

    ''' <summary>
    ''' Column names must match the XML element names exactly, because both loaders index rows by
    ''' element name. The file is read at once, so it must exist and parse.
    ''' </summary>
    Public Sub New(ByVal strDaConFile As String)
        DtMaster = New DataTable("ConnectionMaster")
        DtConnection = New DataTable("ConnectionDetail")

        With DtMaster
            .Columns.Add("PoolingEnabled", GetType(System.String))
            .Columns.Add("PoolingBehavior", GetType(System.String))
            .Columns.Add("MaxPoolSize", GetType(System.Int32))
            .Columns.Add("WaitIntervalSeconds", GetType(System.Int32))
            .Columns.Add("PoolTimeoutSeconds", GetType(System.Int32))
        End With

        With DtConnection
            .Columns.Add("Name", GetType(System.String))
            .Columns.Add("ConnectionString", GetType(System.String))
            .Columns.Add("Default", GetType(System.String))
            .Columns.Add("Description", GetType(System.String))
            .Columns.Add("ConnectionType", GetType(System.String))
        End With

        DaConnectionFile = strDaConFile
        LoadConnectionSettings()
    End Sub

    ''' <summary>
    ''' Clearing first makes repeated calls reload the tables rather than append to them.
    ''' </summary>
    Public Sub LoadConnectionSettings()
        DtMaster.Rows.Clear()
        DtConnection.Rows.Clear()
        LoadMaster()
        LoadDetail()
    End Sub

    Private Sub LoadMaster()
        Dim xDoc As New XmlDocument
        xDoc.Load(DaConnectionFile)

        Dim xNode As XmlNodeList = xDoc.GetElementsByTagName("Connections")
        Dim xChildNode As XmlNodeList
        Dim xIsFirstNode As Boolean
        ' One row serves all Connections elements, so if several exist, later values overwrite
        ' earlier ones. Exactly one row is added even when none is found, leaving its columns
        ' DBNull.
        Dim drMaster As DataRow = DtMaster.NewRow()
        For Each aTmpX As XmlNode In xNode
            xChildNode = aTmpX.ChildNodes
            xIsFirstNode = True
            For Each aTmpY As XmlNode In xChildNode
                If xIsFirstNode Then
                    xIsFirstNode = False
                End If
                ' Only these five children are copied, so the Definitions child is skipped here.
                ' Text put into the Int32 columns is converted by the DataRow, and non-numeric
                ' text raises an exception.
                If aTmpY.Name.Equals("PoolingEnabled") Or aTmpY.Name.Equals("PoolingBehavior") Or aTmpY.Name.Equals("MaxPoolSize") Or aTmpY.Name.Equals("WaitIntervalSeconds") Or aTmpY.Name.Equals("PoolTimeoutSeconds") Then
                    drMaster(aTmpY.Name) = aTmpY.InnerText
                End If
            Next
        Next
        DtMaster.Rows.Add(drMaster)
    End Sub

    Private Sub LoadDetail()
        Dim xDoc As New XmlDocument
        xDoc.Load(DaConnectionFile)

        Dim xNode As XmlNodeList = xDoc.GetElementsByTagName("Definition")
        Dim xChildNode As XmlNodeList
        Dim xIsFirstNode As Boolean
        For Each aTmpX As XmlNode In xNode
            xChildNode = aTmpX.ChildNodes
            xIsFirstNode = True
            Dim drConnection As DataRow = DtConnection.NewRow()
            For Each aTmpY As XmlNode In xChildNode
                If xIsFirstNode Then
                    xIsFirstNode = False
                End If
                ' Each child element name is used as a column name. An element that is not one of
                ' the five detail columns makes the DataRow throw and stops loading.
                drConnection(aTmpY.Name) = aTmpY.InnerText
            Next
            DtConnection.Rows.Add(drConnection)
        Next
    End Sub

    ''' <summary>
    ''' Always writes to the executable's directory, as the assembly name plus .daConnections, and
    ''' never to DaConnectionFile. dsData needs a ConnectionDetail table and a ConnectionMaster
    ''' table with at least one row; only that first row is written.
    ''' </summary>
    Public Shared Sub CreateXML(ByVal dsData As DataSet)
        'path to file
        Dim strFileName As String = String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, ".daConnections")

        Dim xw As XmlTextWriter = Nothing
        Try
            xw = New XmlTextWriter(strFileName, System.Text.Encoding.UTF8)

            xw.WriteStartDocument()
            xw.WriteComment(String.Format("Last modified : {0}", Now.ToString))
            xw.WriteStartElement("Connections")
            xw.WriteElementString("PoolingEnabled", dsData.Tables("ConnectionMaster").Rows(0).Item("PoolingEnabled").ToString)
            xw.WriteElementString("PoolingBehavior", dsData.Tables("ConnectionMaster").Rows(0).Item("PoolingBehavior").ToString)
            xw.WriteElementString("MaxPoolSize", dsData.Tables("ConnectionMaster").Rows(0).Item("MaxPoolSize").ToString)
            xw.WriteElementString("WaitIntervalSeconds", dsData.Tables("ConnectionMaster").Rows(0).Item("WaitIntervalSeconds").ToString)
            xw.WriteElementString("PoolTimeoutSeconds", dsData.Tables("ConnectionMaster").Rows(0).Item("PoolTimeoutSeconds").ToString)
            xw.WriteStartElement("Definitions")
            For Each dRow As DataRow In dsData.Tables("ConnectionDetail").Rows
                xw.WriteStartElement("Definition")
                xw.WriteElementString("Name", dRow.Item("Name").ToString)
                xw.WriteElementString("ConnectionString", dRow.Item("ConnectionString").ToString)
                xw.WriteElementString("Default", dRow.Item("Default").ToString)
                xw.WriteElementString("Description", dRow.Item("Description").ToString)
                xw.WriteElementString("ConnectionType", dRow.Item("ConnectionType").ToString)
                xw.WriteEndElement()
            Next
            ' The first call closes Definitions and the second closes Connections.
            xw.WriteEndElement()
            xw.WriteEndElement()
            xw.Flush()
        Finally
            If xw IsNot Nothing Then
                xw.Close()
            End If
            xw = Nothing
        End Try
    End Sub

End Class
