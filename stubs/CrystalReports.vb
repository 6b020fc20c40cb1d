' Stand-in for the Crystal Reports runtime, which can't be had here: a renderer stand-in, not the
' engine. Export writes a plain text file, not a PDF: each parameter with its value, then each row
' of the data source with its column names and values.
Imports System.IO

Namespace Global.CrystalDecisions.Shared

    Public Enum ExportFormatType
        PortableDocFormat
    End Enum

    Public Enum ExportDestinationType
        DiskFile
    End Enum

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class ExportOptions
        Public Property ExportFormatType As ExportFormatType
        Public Property ExportDestinationType As ExportDestinationType
        Public Property DestinationOptions As Object
    End Class
End Namespace

Namespace Global.CrystalDecisions.CrystalReports.Engine

    Public Class ReportClass
        Implements IDisposable

        Private ReadOnly Parameters As New List(Of KeyValuePair(Of String, Object))
        Private Data As DataTable
        Public ReadOnly Property ExportOptions As New CrystalDecisions.Shared.ExportOptions

        Public Sub SetDataSource(ByVal dataSource As DataTable)
            Data = dataSource
        End Sub

        Public Sub SetParameterValue(ByVal name As String, ByVal value As Object)
            Parameters.Add(New KeyValuePair(Of String, Object)(name, value))
        End Sub

        Public Sub Export()
            Using w As New StreamWriter(CType(ExportOptions.DestinationOptions, CrystalDecisions.Shared.DiskFileDestinationOptions).DiskFileName)
                For Each p In Parameters
                    w.WriteLine(p.Key & ": " & p.Value)
                Next
                For Each row As DataRow In Data.Rows
                    w.WriteLine()
                    For Each col As DataColumn In Data.Columns
                        w.WriteLine(col.ColumnName & ": " & row(col).ToString)
                    Next
                Next
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Parameters.Clear()
            Data = Nothing
        End Sub
    End Class
End Namespace
