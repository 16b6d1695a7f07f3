' Stand-in for the Crystal Reports runtime, a renderer that can't be had here. It renders nothing:
' the viewer lists the rows of the DataSet handed to SetDataSource, so a person reads what would be printed.
Imports System.Collections.Generic
Imports System.Data
Imports System.Windows.Forms

Namespace CrystalDecisions.Shared
    Public Class ConnectionInfo
        Public ServerName, DatabaseName, UserID, Password As String

        Public Sub SetConnection(ByVal server As String, ByVal database As String, ByVal user As String, ByVal password As String)
            ServerName = server
            DatabaseName = database
            UserID = user
            Me.Password = password
        End Sub
    End Class
End Namespace

Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Public FileName As String
        Public DataSource As DataSet
        Public ReadOnly DataSourceConnections As New List(Of CrystalDecisions.Shared.ConnectionInfo) From {New CrystalDecisions.Shared.ConnectionInfo}

        ''' <summary>
        ''' Only keeps the name here; Crystal Reports throws when the report file can't be loaded.
        ''' </summary>
        Public Sub Load(ByVal filename As String)
            Me.FileName = filename
        End Sub
        ''' <summary>
        ''' Empty here; Crystal Reports checks the report's database connection.
        ''' </summary>
        Public Sub VerifyDatabase()
        End Sub
        Public Sub SetDataSource(ByVal dataSet As DataSet)
            DataSource = dataSet
        End Sub
    End Class
End Namespace

Namespace CrystalDecisions.Windows.Forms
    Public Class CrystalReportViewer
        Inherits UserControl

        Public ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
        Public ShowRefreshButton, ShowCloseButton, ShowGroupTreeButton As Boolean
        Private source As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Public Sub New()
            Controls.Add(Grid)
        End Sub

        Public Property ReportSource() As Object
            Get
                Return source
            End Get
            Set(ByVal value As Object)
                source = value
                Grid.DataSource = source.DataSource.Tables(0)
            End Set
        End Property
    End Class
End Namespace
