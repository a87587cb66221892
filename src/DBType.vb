''' <summary>
''' Kind of database behind a FitsConnection (FitsConnection.Dscp). Declared in the root
''' namespace so that it wins over System.Data.DbType of the project import System.Data.
''' </summary>
Public Enum DBType
    Access = 1
    Postgres = 2
    SQLite = 3
End Enum
