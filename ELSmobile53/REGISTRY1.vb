''' <summary>
''' Reads and writes string values under keys of the current user's registry hive through
''' Microsoft.Win32.Registry.CurrentUser. Each function opens its key, does one job, closes the key
''' and returns True, or returns False when the key is absent. Exceptions are shown through
''' FUNCTIONS1.MsgBox1 and also give False. None of the functions creates the key named by sKeyName,
''' so it must exist before a value is set or a subkey added.
''' </summary>
Module REGISTRY1
    '--------------------------
    Public Function CreateNewUserKey( _
    ByVal sKeyName As String, _
    ByVal sNewSubKeyName As String) _
    As Boolean
        '--------------------------
        Dim oKey As Microsoft.Win32.RegistryKey
        Dim oSub As Microsoft.Win32.RegistryKey

        Try
            ' The key is opened writable because CreateSubKey needs write access. A missing parent
            ' gives False without a message.
            oKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
            sKeyName, _
            True)

            If oKey Is Nothing Then
                Return False
            End If

            ' CreateSubKey opens the subkey if it already exists, so a repeated call with the same
            ' name still returns True.
            oSub = oKey.CreateSubKey(sNewSubKeyName)

            If oSub Is Nothing Then
                oKey.Close()
                Return False
            End If

            oSub.Close()

            oKey.Close()

            Return True

        Catch eX As Exception
            Dim ErrText As String = USINGX.using2S("Error: Registry.CreateSubKey(#, #)", sKeyName, sNewSubKeyName) + vbCrLf + eX.Message
            FUNCTIONS1.MsgBox1(ErrText, vbExclamation, "")
        End Try
        Return False
    End Function

    '--------------------------
    Public Function SetUserKeyString( _
    ByVal sKeyName As String, _
    ByVal sValueName As String, _
    ByVal vValueSetting As String) As Boolean
        '--------------------------
        Dim oKey As Microsoft.Win32.RegistryKey
        Dim oValue As String = ""

        Try
            oKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
            sKeyName, _
            True)

            If oKey Is Nothing Then
                Return False
            End If

            oValue = oKey.GetValue(sValueName, "").ToString

            ' Writes only on change. A stored non-string is compared through ToString, so a DWORD
            ' 5 matches "5" and keeps its kind; an absent value reads as "", so setting "" creates
            ' nothing and still returns True.
            If oValue <> vValueSetting Then
                oKey.SetValue(sValueName, vValueSetting, _
                    Microsoft.Win32.RegistryValueKind.String)
            End If

            oKey.Close()

            Return True

        Catch eX As Exception
            Dim ErrText As String = USINGX.using2S("Error: Registry.SetValue(#, #)", sValueName, vValueSetting) + vbCrLf + eX.Message
            FUNCTIONS1.MsgBox1(ErrText, vbExclamation, "")
        End Try
        Return False
    End Function

    '--------------------------
    Public Function QueryUserKeyString( _
    ByVal sKeyName As String, _
    ByVal sValueName As String, _
    ByRef vValueSetting As String) As Boolean
        '--------------------------
        Dim oKey As Microsoft.Win32.RegistryKey

        Try
            oKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
            sKeyName, _
            False)

            If oKey Is Nothing Then
                Return False
            End If

            ' A missing value also yields "" and True, so empty and absent look alike. A missing
            ' key returns False before vValueSetting is touched.
            vValueSetting = oKey.GetValue(sValueName, "").ToString

            oKey.Close()

            Return True

        Catch eX As Exception
            Dim ErrText As String = USINGX.using1S("Error: Registry.GetValue(#)", sValueName) + vbCrLf + eX.Message
            FUNCTIONS1.MsgBox1(ErrText, vbExclamation, "")
        End Try
        Return False
    End Function

End Module
