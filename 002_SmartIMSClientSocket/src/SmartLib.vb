Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Windows.Forms
''' <summary>
''' Shared helpers for MDI form handling, copying DataTable and DataRow contents by column name,
''' change detection, fixed date bounds, Y/N conversion and GZip compression.
''' </summary>
Public Class SmartLib
    ''' <summary>
    ''' Mapped to one-letter codes by GetSystemObjectType.
    ''' </summary>
    Public Enum SystemObjectType
        Screen = 1
        Process = 2
        Enquiry = 3
        Report = 4
    End Enum

#Region "Form Handling"
    Public Shared Sub CallMDI(ByVal fParentForm As XtraForm, ByVal fChildForm As XtraForm)
        fChildForm.MdiParent = fParentForm
        fChildForm.Show()
    End Sub
    ''' <summary>
    ''' CreateInstance looks the name up case-insensitively in the executing assembly and returns
    ''' Nothing if no type matches. The following MdiParent assignment then throws
    ''' NullReferenceException, which is reported as an invalid form name. A type that is not an
    ''' XtraForm fails the CType and is shown through the general handler.
    ''' </summary>
    Public Shared Sub CallMDI(ByVal fParentForm As XtraForm, ByVal strFormName As String)

        Try
            Dim ChildForm As XtraForm = CType(Assembly.GetExecutingAssembly().CreateInstance(strFormName, True), XtraForm)
            ChildForm.MdiParent = fParentForm
            ChildForm.Show()
        Catch ex As NullReferenceException
            MessageBox.Show("Invalid Form name.", "Form not found")
        Catch ex As Exception
            MessageBox.Show(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Only children whose Name starts with "cli2" or "cli4" are closed; others stay open and any
    ''' exception is swallowed. MdiChildren returns an array, so closing forms inside the loop does
    ''' not disturb the enumeration.
    ''' </summary>
    Public Shared Sub CloseAllMDI(ByVal fParentForm As XtraForm)
        Try
            For Each Step1 As XtraForm In fParentForm.MdiChildren
                If Step1.Name.StartsWith("cli2") Or Step1.Name.StartsWith("cli4") Then
                    Step1.Close()
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub MinimizeAllMDI(ByVal fParentForm As XtraForm)
        ' The For Each casts every child to XtraForm, so a plain Form child throws
        ' InvalidCastException here and in the two sibling loops.
        For Each Step1 As XtraForm In fParentForm.MdiChildren
            Step1.WindowState = FormWindowState.Minimized
        Next
    End Sub
    Public Shared Sub MaximizeAllMDI(ByVal fParentForm As XtraForm)
        For Each Step1 As XtraForm In fParentForm.MdiChildren
            Step1.WindowState = FormWindowState.Maximized
        Next
    End Sub
    Public Shared Sub RestoreAllMDI(ByVal fParentForm As XtraForm)
        For Each Step1 As XtraForm In fParentForm.MdiChildren
            Step1.WindowState = FormWindowState.Normal
        Next
    End Sub

    ''' <summary>
    ''' Uses the same name lookup and error handling as CallMDI but shows the form modally.
    ''' </summary>
    Public Shared Sub CallFormAsDialog(ByVal strFormName As String)

        Try
            Dim ChildForm As XtraForm = CType(Assembly.GetExecutingAssembly().CreateInstance(strFormName, True), XtraForm)
            ChildForm.ShowDialog()
        Catch ex As NullReferenceException
            MessageBox.Show("Invalid Form name.", "Form not found")
        Catch ex As Exception
            MessageBox.Show(ex.ToString())
        End Try
    End Sub
#End Region

#Region "Data Handling"
    ''' <summary>
    ''' Sets every caption back to the column name, discarding any custom captions.
    ''' </summary>
    Public Shared Sub DBMakeDataTableCaptionAsColumn(ByRef dt As DataTable)
        Dim columnObj As DataColumn
        For Each columnObj In dt.Columns
            dt.Columns(columnObj.ColumnName).Caption = columnObj.ColumnName
        Next
    End Sub
    ''' <summary>
    ''' Expects the grid view to hold a column with each DataTable column's name.
    ''' </summary>
    Public Shared Sub DBMakeGridViewCaptionAsColumnName(ByRef gv As GridView, ByRef dt As DataTable)
        Dim columnObj As DataColumn
        For Each columnObj In dt.Columns
            gv.Columns(columnObj.ColumnName).Caption = columnObj.ColumnName
        Next
    End Sub
    ''' <summary>
    ''' Clears the destination first, then adds one new row per source row, copying only the columns
    ''' whose names exist in both tables. Destination-only columns get their default values, and
    ''' every copied row is in the Added state.
    ''' </summary>
    Public Shared Sub DBCopyDataTableToDataTableWithColumnExists(ByVal dtSource As DataTable, ByVal dtDestination As DataTable)
        dtDestination.Rows.Clear()
        For Each drV As DataRow In dtSource.Rows
            With dtDestination
                Dim drC = .NewRow()
                For Each colC As DataColumn In dtSource.Columns
                    If .Columns.Contains(colC.ColumnName) Then drC(colC.ColumnName) = drV(colC.ColumnName)
                Next
                .Rows.Add(drC)
            End With
        Next
    End Sub
    ''' <summary>
    ''' Copies only the columns present in both rows by name; the overloads below add a
    ''' case-insensitive exclusion list.
    ''' </summary>
    Public Shared Sub DBCopyDataRowToDataRowWithColumnExists(ByVal drSource As DataRow, ByVal drDestination As DataRow)
        For Each colC As DataColumn In drSource.Table.Columns
            If drDestination.Table.Columns.Contains(colC.ColumnName) Then drDestination(colC.ColumnName) = drSource(colC.ColumnName)
        Next
    End Sub
    ''' <summary>
    ''' Called with a single string argument, VB picks the non-ParamArray String overload below, so
    ''' that text is split on ";" rather than treated as one column name.
    ''' </summary>
    Public Shared Sub DBCopyDataRowToDataRowWithColumnExists(ByVal drSource As DataRow, ByVal drDestination As DataRow, ByVal ParamArray excludeColumns() As String)
        For Each colC As DataColumn In drSource.Table.Columns
            Dim ExistExcludeList As Boolean = False
            For Each excColC As String In excludeColumns
                If colC.ColumnName.ToLower = excColC.ToLower Then ExistExcludeList = True : Exit For
            Next
            If Not ExistExcludeList AndAlso drDestination.Table.Columns.Contains(colC.ColumnName) Then drDestination(colC.ColumnName) = drSource(colC.ColumnName)
        Next
    End Sub
    ''' <summary>
    ''' For example, "ID;Code" skips columns "id" and "CODE". Names are not trimmed, so "ID; Code"
    ''' would fail to skip "Code".
    ''' </summary>
    Public Shared Sub DBCopyDataRowToDataRowWithColumnExists(ByVal drSource As DataRow, ByVal drDestination As DataRow, ByVal excludeColumns As String)
        Dim excludeColumnList() As String = excludeColumns.Split(";"c)
        For Each colC As DataColumn In drSource.Table.Columns
            Dim ExistExcludeList As Boolean = False
            For Each excColC As String In excludeColumnList
                If colC.ColumnName.ToLower = excColC.ToLower Then ExistExcludeList = True : Exit For
            Next
            If Not ExistExcludeList AndAlso drDestination.Table.Columns.Contains(colC.ColumnName) Then drDestination(colC.ColumnName) = drSource(colC.ColumnName)
        Next
    End Sub
#End Region

#Region "Smart Objects"
    ''' <summary>
    ''' Any value outside the four members also maps to "R", the same code as Report.
    ''' </summary>
    Public Shared Function GetSystemObjectType(ByVal enumSystemObjectType As SmartLib.SystemObjectType) As String
        Select Case enumSystemObjectType
            Case SystemObjectType.Screen
                Return "S"

            Case SystemObjectType.Process
                Return "P"

            Case SystemObjectType.Enquiry
                Return "Q"

            Case SystemObjectType.Report
                Return "R"

            Case Else
                Return "R"

        End Select
    End Function
#End Region

#Region "Max and min date"
    ''' <summary>
    ''' Fixed sentinel bounds of 01/01/3000 and 01/01/1899, returned as new values on each call.
    ''' </summary>
    Public Shared Function SmartMaxDate() As Date
        Return New Date(3000, 1, 1)     '01/01/3000
    End Function
    Public Shared Function SmartMinDate() As Date
        Return New Date(1899, 1, 1)     '01/01/1899
    End Function
#End Region

#Region "Open URL"
    Public Shared Sub OpenURL(ByVal URL As String)
        Process.Start(URL)
    End Sub
#End Region

#Region "Dataset Manipulation"
    ''' <summary>
    ''' Returns True at the first Added or Deleted row, or at the first column whose Original and
    ''' Current values differ. The row-state test comes before reading the Original version, which
    ''' Added rows lack. Because the test sits inside the column loop, tables without columns never
    ''' report changes, and a field edited back to its original value counts as unchanged.
    ''' </summary>
    Public Shared Function HasChanges(ByVal dataSet As DataSet) As Boolean
        If dataSet Is Nothing Then
            Return False
        End If
        For i As Integer = 0 To dataSet.Tables.Count - 1
            For j As Integer = 0 To dataSet.Tables(i).Rows.Count - 1
                For k As Integer = 0 To dataSet.Tables(i).Columns.Count - 1
                    If dataSet.Tables(i).Rows(j).RowState = DataRowState.Added OrElse dataSet.Tables(i).Rows(j).RowState = DataRowState.Deleted Then
                        Return True
                    End If
                    If Not dataSet.Tables(i).Rows(j)(k, DataRowVersion.Original).Equals(dataSet.Tables(i).Rows(j)(k, DataRowVersion.Current)) Then
                        Return True
                    End If
                Next
            Next
        Next

        Return False
    End Function
#End Region

#Region "Data Conversion"
    ''' <summary>
    ''' Any True gives "Y" and False gives "N".
    ''' </summary>
    Public Shared Function ConvertBooleanToYN(ByVal bValue As Boolean) As String
        If bValue = True Then
            Return "Y"
        Else
            Return "N"
        End If
    End Function

    ''' <summary>
    ''' The compressor is closed before ToArray so the GZip trailer is written into the stream;
    ''' MemoryStream.ToArray still works after the stream is closed.
    ''' </summary>
    Public Shared Function Compress(ByVal data As Byte()) As Byte()
        Using stream As New MemoryStream()
            Using compressor As New System.IO.Compression.GZipStream(stream, System.IO.Compression.CompressionMode.Compress)
                compressor.Write(data, 0, data.Length)
                compressor.Close()

                Return stream.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads the GZip data in chunks of 4096001 bytes (VB array bounds are inclusive) until Read
    ''' returns 0, then decodes all of it as UTF-8. It returns text, whereas Compress works on
    ''' bytes.
    ''' </summary>
    Public Shared Function Decompress(ByVal data As Byte()) As String
        Using stream As New MemoryStream(data)
            Using decompressor As New System.IO.Compression.GZipStream(stream, System.IO.Compression.CompressionMode.Decompress)
                Dim bytesWritten As Byte() = New Byte(4096000) {}

                Using output As New MemoryStream()
                    Dim bytesRead As Integer = decompressor.Read(bytesWritten, 0, bytesWritten.Length)
                    Do While bytesRead > 0
                        output.Write(bytesWritten, 0, bytesRead)
                        bytesRead = decompressor.Read(bytesWritten, 0, bytesWritten.Length)
                    Loop

                    Return System.Text.Encoding.UTF8.GetString(output.ToArray())
                End Using
            End Using
        End Using
    End Function

#End Region

End Class
