''' <summary>
''' Byte-sized list of database back ends, numbered from Access at 0 to All at 5.
''' </summary>
Public Enum TDBAccessType As Byte
    Access
    MSDE
    MySQL
    SQLServer
    Oracle
    All
End Enum
