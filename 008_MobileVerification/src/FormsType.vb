' Lists the form identifiers as zero-based values, with None set to -1, outside the others' range.
Option Explicit On
Option Strict On

Imports System.Data.OleDb
Imports System.xml
Imports System.io

Public Enum FormsType
    None = -1
    Main = 0
    IO = 1
    Settings = 2
    ScanKey = 3
    Scan = 4
    Detail = 5
    Restore = 6
    List = 7
    ExChoose = 8
    OfficeID = 9
    Back = 10
End Enum
