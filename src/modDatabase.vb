Imports Evrinix_Shared.EvrinixCurtain_Database
Imports MySql.Data.MySqlClient
Imports MySql.Data
Partial Module modDatabase
    ''' <summary> Die (statische) Verbindung zur MySQL-Datenbank </summary>
    Public Connection As MySqlConnection
End Module
