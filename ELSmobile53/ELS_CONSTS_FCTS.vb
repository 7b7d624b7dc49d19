Module ELS_CONSTS_FCTS

    ''' <summary>
    ''' One radio broadcast ident (71 bytes) as waitbroadcast4F splits it: the strings are hex text,
    ''' the numbers are read from their hex fields.
    ''' </summary>
    Public Structure BroadcastDataType
        Public _00_DEST_TYP_SNR As String
        Public _01_SOURCE_TYP_SNR As String
        Public _02_DEVICE_TYP_SNR As String
        Public _03_CPU_ID As String
        Public _04_KEY_DEV_PUB As String
        Public _05_ROUTING_NO As Integer
        Public _06_CNT_SM_DL As Integer
        Public _07_CNT_SM_UL As Integer
        Public _08_CRYPTO As Integer
        Public _09_SIGNATURE As Integer
        Public _10_NONCE As Integer
        Public _11_RF_CHANNEL As Integer
        Public _12_SYNCWORD As Integer
        Public _13_BC_DOT_DATA As String
    End Structure

    ' The first character of s, count times (FUNCTIONS1.strS). Example: StringS("0", 4) = "0000".
    Function StringS(ByVal s As String, ByVal count As Integer) As String
        Return strS(s, count)
    End Function

    ' Two upper-case hex digits per byte; dotted puts a "." between the bytes. Example: {&H1, &HAB}
    ' gives "01AB", dotted "01.AB".
    Function ByteArrayToHexAscii(ByVal bytes() As Byte, Optional ByVal dotted As Boolean = False) As String
        Return String.Join(If(dotted, ".", ""), Array.ConvertAll(bytes, Function(b) b.ToString("X2")))
    End Function

End Module
