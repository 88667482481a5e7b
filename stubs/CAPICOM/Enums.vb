' Stand-in for the CAPICOM COM library's enumerations (only the values the program uses).
Namespace CAPICOM

    ''' <summary>Symmetric algorithms, in the order the program's own EncriptionAlgorithm gives them.</summary>
    Public Enum CAPICOM_ENCRYPTION_ALGORITHM
        CAPICOM_ENCRYPTION_ALGORITHM_RC2 = 0
        CAPICOM_ENCRYPTION_ALGORITHM_RC4 = 1
        CAPICOM_ENCRYPTION_ALGORITHM_DES = 2
        CAPICOM_ENCRYPTION_ALGORITHM_3DES = 3
        CAPICOM_ENCRYPTION_ALGORITHM_AES = 4
    End Enum

    Public Enum CAPICOM_ENCRYPTION_KEY_LENGTH
        CAPICOM_ENCRYPTION_KEY_LENGTH_MAXIMUM = 0
    End Enum

    Public Enum CAPICOM_SECRET_TYPE
        CAPICOM_SECRET_PASSWORD = 0
    End Enum

    Public Enum CAPICOM_ENCODING_TYPE
        CAPICOM_ENCODE_BASE64 = 0
    End Enum

    Public Enum CAPICOM_SIGNED_DATA_VERIFY_FLAG
        CAPICOM_VERIFY_SIGNATURE_ONLY = 0
        CAPICOM_VERIFY_SIGNATURE_AND_CERTIFICATE = 1
    End Enum

    Public Enum CAPICOM_STORE_LOCATION
        CAPICOM_LOCAL_MACHINE_STORE = 1
        CAPICOM_CURRENT_USER_STORE = 2
        CAPICOM_SMART_CARD_USER_STORE = 4
    End Enum

    Public Enum CAPICOM_CERTIFICATE_FIND_TYPE
        CAPICOM_CERTIFICATE_FIND_KEY_USAGE = 12
    End Enum

    Public Enum CAPICOM_KEY_USAGE
        CAPICOM_DIGITAL_SIGNATURE_KEY_USAGE = &H80
    End Enum

End Namespace
