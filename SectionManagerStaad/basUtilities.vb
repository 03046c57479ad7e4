' Shared constants for the Jet database files, their connection prefix and the DBInfo country key,
' plus a helper that collapses repeated spaces.
Imports System


Public Module basUtilities
    Public Const p_DB_EXT As String = ".mdb"
    Public Const p_DB_CONNECTION_STRING As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="

    Public Const p_FIELD_KEY_COUNTRY_ADJ As String = "CountryAdj"

#Region "General methods - Strings"
    Public Function CondenseBlanks(s As String) As String
        Do
            s = s.Replace("  ", " ")
        Loop While InStr(s, "  ") > 0
        Return s
    End Function

#End Region

End Module
