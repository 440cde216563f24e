' Stand-in for Galtarix.Mailroom.Statistic.StatisticDatabase, the statistics database access component:
' opens a statistics database (a StatDB.mdb file, or a connection string) through the OLE DB stand-in.
Imports System.Data.OleDb
Imports System.Globalization

Namespace Global.Galtarix.Mailroom.Statistic

    Public Class StatisticDatabase

        Public Enum eDBType
            MSAccess
            OLEDB
        End Enum

        Private m_eDBType As eDBType
        Private m_oConnection As OleDbConnection
        Private m_sDBFilename As String

        Public Sub New(ByVal eType As eDBType)
            m_eDBType = eType
        End Sub

        ''' <summary>
        ''' Opens a StatDB.mdb path (MSAccess) or a connection string (OLEDB); fails when it is not a
        ''' statistics database.
        ''' </summary>
        Public Sub Open(ByVal sSource As String)
            Dim oConnection As New OleDbConnection(If(m_eDBType = eDBType.MSAccess, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sSource, sSource))
            Try
                oConnection.Open()
                Call New OleDbCommand("SELECT COUNT(*) FROM [T_Batch];", oConnection).ExecuteReader(CommandBehavior.Default).Close()
            Catch ex As Exception
                oConnection.Close()
                Throw New Exception(String.Format("'{0}' cannot be opened as a statistics database: {1}", sSource, ex.Message), ex)
            End Try
            m_oConnection = oConnection
            m_sDBFilename = If(m_eDBType = eDBType.MSAccess, sSource, oConnection.FilePath)
        End Sub

        Public Sub Close()
            If m_oConnection IsNot Nothing Then m_oConnection.Close()
            m_oConnection = Nothing
        End Sub

        Public ReadOnly Property DBFilename() As String
            Get
                Return m_sDBFilename
            End Get
        End Property

        ''' <summary>The OLE DB connection string of the open database, for the report controls' connection.</summary>
        Public ReadOnly Property ConnectionString() As String
            Get
                Return m_oConnection.ConnectionString
            End Get
        End Property

        ''' <summary>The text of a field name as the database holds it.</summary>
        Public Shared Function InternalStringParsed(ByVal s As String) As String
            Return s
        End Function

        ''' <summary>A date as the SQL's #...# and CONVERT(DATETIME, ..., 101) read it: MM/dd/yyyy.</summary>
        Public Shared Function DateToInternalString(ByVal dt As Date) As String
            Return dt.ToString("MM\/dd\/yyyy", CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
