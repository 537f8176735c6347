' A stand-in for the DAO COM library (the Jet database engine) that hands on to SQLite through
' Mono.Data.Sqlite. This file holds the DAO constants the program passes to OpenRecordset and Execute.
Option Strict On
Option Explicit On

''' <summary>
''' The kind of recordset OpenRecordset makes. Table and dynaset recordsets can be written through
''' AddNew/Edit/Update/Delete; snapshot and forward-only ones are read only.
''' </summary>
Public Enum RecordsetTypeEnum
    dbOpenTable = 1
    dbOpenDynaset = 2
    dbOpenSnapshot = 4
    dbOpenForwardOnly = 8
End Enum

''' <summary>
''' Options of OpenRecordset and Execute. dbFailOnError is accepted for Execute: SQLite runs each
''' statement whole or not at all and always raises its error.
''' </summary>
Public Enum RecordsetOptionEnum
    dbReadOnly = 4
    dbFailOnError = 128
End Enum
