' Defines a fixed set of numeric codes that the zip-related code can report, each kept as a
' module-level Long constant so any caller in the project can compare against it.
#Region "Imports"
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip
#End Region

Module modZip

    'Cette ID doit être unique et ne peut pas être modifiée dans le temps.
    Public Const ZIP_ERR_FILE_EXIST As Long = 101400000001
    ''' <summary>
    ''' These values exceed the Int32 maximum of 2,147,483,647 (for example 101400000002), so they
    ''' must stay Long.
    ''' </summary>
    Public Const ZIP_ERR_FILE_DONT_EXIST As Long = 101400000002
    Public Const ZIP_ERR_NO_FILES_TO_COMPRESS As Long = 101400000003
    Public Const ZIP_ERR_NO_COMPRESSED_FILE As Long = 101400000004
    Public Const ZIP_ERR_NO_DIRECTORY As Long = 101400000005
    Public Const ZIP_USER_ABORT As Long = 101400000006
    Public Const ZIP_ERR_NO_FILES_TO_DECOMPRESS As Long = 101400000007
    ''' <summary>
    ''' This code and the next one have a 1 in the fifth digit where the earlier codes have a 0.
    ''' </summary>
    Public Const ZIP_ERR_ITEM_UNKNOWN As Long = 101410000008
    Public Const ZIP_ERR_FILE_NOT_BROWSABLE As Long = 101410000009

End Module
