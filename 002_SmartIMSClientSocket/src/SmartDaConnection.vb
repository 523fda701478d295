Imports System.Xml
''' <summary>
''' Reads connection settings from an XML file into two DataTables, and can write them back in the
''' same layout.
''' </summary>
Public Class SmartDaConnection
    ''' <summary>
    ''' Single-row table of pool settings taken from the Connections element.
    ''' </summary>
    Dim FDtMaster As DataTable
    Public Property DtMaster() As DataTable
        Get
            Return FDtMaster
        End Get
        Set(ByVal value As DataTable)
            FDtMaster = value
        End Set
    End Property
    ''' <summary>
    ''' One row per Definition element, each holding one named connection string.
    ''' </summary>
    Dim FDtConnection As DataTable
    Public Property DtConnection() As DataTable
        Get
            Return FDtConnection
        End Get
        Set(ByVal value As DataTable)
            FDtConnection = value
        End Set
    End Property
    Dim FDaConnectionFile As String
    Public Property DaConnectionFile() As String
        Get
            Return FDaConnectionFile
        End Get
        Set(ByVal value As String)
            FDaConnectionFile = value
        End Set
    End Property

    ''' <summary>
    ''' Column names must match the XML element names, because the loaders index row columns by
    ''' element name. The path is set before LoadConnectionSettings runs, since both loaders read
    ''' it. A missing or malformed file makes New throw.
    ''' </summary>
    Public Sub New(ByVal strDaConFile As String)
        FDtMaster = New DataTable(("ConnectionMaster"))
        With Me.DtMaster

            .Columns.Add("PoolingEnabled", GetType(String))
            .Columns.Add("PoolingBehavior", GetType(String))
            ' Integer columns convert the element text on assignment, so text that is not a whole
            ' number makes the load throw.
            .Columns.Add("MaxPoolSize", GetType(Integer))
            .Columns.Add("WaitIntervalSeconds", GetType(Integer))
            .Columns.Add("PoolTimeoutSeconds", GetType(Integer))

        End With

        FDtConnection = New DataTable(("ConnectionDetail"))
        With Me.DtConnection

            .Columns.Add("Name", GetType(String))
            .Columns.Add("ConnectionString", GetType(String))
            .Columns.Add("Default", GetType(String))
            .Columns.Add("Description", GetType(String))
            .Columns.Add("ConnectionType", GetType(String))

        End With
        DaConnectionFile = strDaConFile

        LoadConnectionSettings()
    End Sub
    ''' <summary>
    ''' Clearing first lets this be called again to re-read the file without duplicating rows; each
    ''' loader opens the file on its own.
    ''' </summary>
    Public Sub LoadConnectionSettings()
        DtMaster.Rows.Clear()
        DtConnection.Rows.Clear()
        LoadMaster()
        LoadDetail()
    End Sub
    ''' <summary>
    ''' The single row is created before the loop, so with several Connections elements a later
    ''' value overwrites an earlier one. Only the five named children are copied, and others such as
    ''' Definitions are ignored. The row is added even when no Connections element exists, with
    ''' every column DBNull.
    ''' </summary>
    Private Sub LoadMaster()
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(DaConnectionFile)
        Dim xmlList As XmlNodeList = xmlDoc.GetElementsByTagName("Connections")
        Dim xmlNode As XmlNode
        Dim xmlChildList As XmlNodeList
        Dim xmlChildNode As XmlNode
        Dim bIsFirst As Boolean
        Dim _dr As DataRow
        _dr = DtMaster.NewRow
        For Each xmlNode In xmlList
            xmlChildList = xmlNode.ChildNodes
            bIsFirst = True
            For Each xmlChildNode In xmlChildList
                If (bIsFirst) Then
                    bIsFirst = False
                End If
                If (xmlChildNode.Name.Equals("PoolingEnabled") Or _
                    xmlChildNode.Name.Equals("PoolingBehavior") Or _
                    xmlChildNode.Name.Equals("MaxPoolSize") Or _
                    xmlChildNode.Name.Equals("WaitIntervalSeconds") Or _
                    xmlChildNode.Name.Equals("PoolTimeoutSeconds")) Then
                    _dr(xmlChildNode.Name) = xmlChildNode.InnerText
                End If
            Next
        Next
        DtMaster.Rows.Add(_dr)
    End Sub
    ''' <summary>
    ''' Every child of a Definition is copied by its element name. A child whose name is not a
    ''' ConnectionDetail column makes the indexer throw, and columns with no matching child stay
    ''' DBNull. Definition elements are found at any depth.
    ''' </summary>
    Private Sub LoadDetail()
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(DaConnectionFile)
        Dim xmlList As XmlNodeList = xmlDoc.GetElementsByTagName("Definition")
        Dim xmlNode As XmlNode
        Dim xmlChildList As XmlNodeList
        Dim xmlChildNode As XmlNode
        Dim bIsFirst As Boolean
        For Each xmlNode In xmlList
            xmlChildList = xmlNode.ChildNodes
            bIsFirst = True
            Dim _dr As DataRow
            _dr = DtConnection.NewRow
            For Each xmlChildNode In xmlChildList
                If (bIsFirst) Then
                    bIsFirst = False
                End If
                _dr(xmlChildNode.Name) = xmlChildNode.InnerText
            Next
            DtConnection.Rows.Add(_dr)
        Next
    End Sub
    ''' <summary>
    ''' Writes to the application directory as &lt;assembly name&gt;.daConnections, so directory
    ''' C:\App with assembly Client gives C:\App\Client.daConnections, replacing any existing file.
    ''' dsData must hold a table named ConnectionMaster, of which only row 0 is written, and a table
    ''' named ConnectionDetail.
    ''' </summary>
    Public Shared Sub CreateXML(ByVal dsData As DataSet)
        Dim strFile As String = String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, ".daConnections")
        Using writer As XmlTextWriter = New XmlTextWriter(strFile, System.Text.Encoding.UTF8)

            writer.WriteStartDocument()
            ' This timestamp comment is not read back, since the loaders look only at elements.
            writer.WriteComment(String.Format("Last modified : {0}", Now.ToString))
            writer.WriteStartElement("Connections")
            writer.WriteElementString("PoolingEnabled", dsData.Tables("ConnectionMaster").Rows(0)("PoolingEnabled").ToString)
            writer.WriteElementString("PoolingBehavior", dsData.Tables("ConnectionMaster").Rows(0)("PoolingBehavior").ToString)
            writer.WriteElementString("MaxPoolSize", dsData.Tables("ConnectionMaster").Rows(0)("MaxPoolSize").ToString)
            writer.WriteElementString("WaitIntervalSeconds", dsData.Tables("ConnectionMaster").Rows(0)("WaitIntervalSeconds").ToString)
            writer.WriteElementString("PoolTimeoutSeconds", dsData.Tables("ConnectionMaster").Rows(0)("PoolTimeoutSeconds").ToString)
            ' Definitions is nested inside Connections; LoadMaster skips it by name, and
            ' LoadDetail reaches its Definition children through a tag search.
            writer.WriteStartElement("Definitions")
            For Each dr As DataRow In dsData.Tables("ConnectionDetail").Rows
                writer.WriteStartElement("Definition")
                writer.WriteElementString("Name", dr("Name").ToString)
                writer.WriteElementString("ConnectionString", dr("ConnectionString").ToString)
                writer.WriteElementString("Default", dr("Default").ToString)
                writer.WriteElementString("Description", dr("Description").ToString)
                writer.WriteElementString("ConnectionType", dr("ConnectionType").ToString)
                writer.WriteEndElement()
            Next
            ' Closes Definitions; the next line closes Connections.
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.Flush()
        End Using
    End Sub
End Class
