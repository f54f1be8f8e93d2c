' Declares a structure that pairs two signed 32-bit integers, low and high.
Partial Module DllDXADVFileAccess

    Public Structure DXADVInt64
        Public low As Int32
        Public high As Int32
    End Structure

End Module
