Public Module Main
    ''' <summary>
    ''' Implicit values: Microsoft is 0 and Oracle is 1, so reordering changes them.
    ''' </summary>
    Public Enum enumDatabaseType As Short
        Microsoft
        Oracle
    End Enum

    ''' <summary>
    ''' Where wildcards go in a search term.
    ''' </summary>
    Public Enum enumWildcard As Short
        WCNone
        WCFirst
        WCLast
        WCFirstLast
    End Enum

    Public Enum EnumConnectionType As Short
        Unknown = 0

        'SQL Database. (deprecated)
        Odbc = 1

        'SQL Database.
        OdbcSql = 2

        'Oracle Database.
        OdbcOracle = 3

        'SQL Server Database
        SqlServer = 4
    End Enum
End Module
