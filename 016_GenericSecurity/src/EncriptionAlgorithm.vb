''' <summary>
''' Enumerates five cipher choices, valued 0 to 4 in the order listed.
''' </summary>
Public Enum EncriptionAlgorithm
    RC2
    RC4
    DES
    TDES
    AES
End Enum
