Imports System.Data
Imports OleDb


Module Module1
    '...Public DB Variables...
    Public dsAssessee As New DataSet    'Data set for entire Assessee Database
    Public dtAssessee As New DataTable  'A Datatable object of the whole Assessee Database
    Public daAssessee As New OleDbDataAdapter   'An Adapter to move Data between DB & Datatable

    '...Enumerated Constants for Product Ids in IT-Forms Downloader...
    Public Enum Product_Flag
        ''' <summary>
        ''' Values are powers of two so products combine as bit flags, e.g. IT Or VAT = 18, and a
        ''' single product is tested with And.
        ''' </summary>
        ADMIN = 1
        IT = 2
        Forms = 4
        SVT = 8
        VAT = 16
    End Enum
    Public blnClient As Boolean   'If TRUE then the Application is started in Client Mode
    Public cnAssessee As OleDbConnection
    Public cnAdmin As OleDbConnection
    Public DBPath As String
    Public strCnAssessee As String
    Public strCnAdmin As String
    Public strSql As String
    Public strTPITPath As String
End Module
