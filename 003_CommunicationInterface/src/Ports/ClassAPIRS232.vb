''' <summary>
''' Serial settings in the form of the kernel serial API (the DCB values of Parity and StopBits).
''' </summary>
Friend Class ClassAPIRS232

    Enum DataParity
        NoParity = 0
        OddParity = 1
        EvenParity = 2
        MarkParity = 3
        SpaceParity = 4
    End Enum

    Enum DataStopBit
        OneStopBit = 0
        One5StopBits = 1
        TwoStopBits = 2
    End Enum

End Class
