' Stand-in for ComponentOne C1Zip's CompressionLevelEnum, the program's only use of C1Zip
' (its zips are made by Generic.ServiceComponents.ZipManager).
Namespace C1.C1Zip

    Public Enum CompressionLevelEnum
        NoCompression = 0
        BestSpeed = 1
        DefaultCompression = 6
        BestCompression = 9
    End Enum

End Namespace
