' Stand-in for Microsoft DAO 3.6 (the Jet engine's COM library): the field types of its DataTypeEnum
' that the code names, with DAO's values.
Namespace DAO

    Public Enum DataTypeEnum
        dbBoolean = 1
        dbByte = 2
        dbInteger = 3
        dbLong = 4
        dbCurrency = 5
        dbSingle = 6
        dbDouble = 7
        dbDate = 8
        dbBinary = 9
        dbText = 10
        dbLongBinary = 11
        dbMemo = 12
        dbGUID = 15
        dbBigInt = 16
        dbVarBinary = 17
        dbChar = 18
        dbNumeric = 19
        dbDecimal = 20
        dbTime = 22
        dbTimeStamp = 23
    End Enum

End Namespace
