' Stand-in for the maker's common library ZENLELIX.ZENLELIXCommon: the library's exception type.

''' <summary>An exception identified by an eType code; the message is the code's name.</summary>
Public Class cException
    Inherits Exception

    ''' <summary>Error codes. Names differing only in letter case are one member, VB names being case-insensitive.</summary>
    Public Enum eType
        AssertionFailure = 1
        ArguementNullException
        ArgumentNullException
        BadClassVersion
        BadFormat
        eFileReadError
        eInvalidArgument
        FileIONothing
        FileVersionError3
        Incompatible
        IncompatibleVersion
        InvalidArg
        InvalidClassVersion
        InvalidDataStream
        InValidParameters1
        InValidStream
        InValidStreamVersion
        InvalidVersion
        NotSupportedVersionException
        NothingError
        NullPassedAsArgument
        NullReference
        NullStream
        ptr_progerr
        ReadError
        ReadNullError
        StreamNotSet
        StreamReadVersionNotHandled
        StreamVersionMismatch
        Stream_Null_Dev
        Stream_UnknownClassVersion
        svcversion
        VersionNotSupported
        VersionRead
        WriteToNullError
    End Enum

    ''' <summary>How a stored class version relates to the version the reader handles.</summary>
    Public Enum eCompatibility
        Upward = 0
        Tooold = 1
    End Enum

    Public Sub New(ByVal inType As eType)
        MyBase.New(inType.ToString())
    End Sub
End Class
