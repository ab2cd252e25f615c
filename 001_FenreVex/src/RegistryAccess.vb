Imports Microsoft.Win32
Module RegistryAccess
    'The key indicates the path where settings are stored in the Registry
    'The name indicates what setting you want to access
    Public Function GetKeyValue(ByVal KeyName As String, ByVal SubKeyEntry As String) As String
        Dim rkRegKey As RegistryKey
        Dim strKeyVal As String
        Try
            ' CreateSubKey opens the key or creates it, so a read leaves an empty key behind when
            ' none existed. A missing value returns "".
            rkRegKey = Registry.CurrentUser.CreateSubKey(KeyName)
            strKeyVal = rkRegKey.GetValue(SubKeyEntry, "").ToString
            Return strKeyVal
        Catch ex As NullReferenceException
            Return ""
        Finally
            If rkRegKey IsNot Nothing Then rkRegKey.Close()
        End Try
    End Function

    Public Function SetKeyValue(ByVal KeyName As String, ByVal SubKeyEntry As String, ByVal SubKeyValue As String) As Boolean
        'This will update preference settings
        Dim rkRegKey As RegistryKey
        Try
            rkRegKey = Registry.CurrentUser.CreateSubKey(KeyName)
            rkRegKey.SetValue(SubKeyEntry, SubKeyValue)
            Return True
        Catch
            Return False
        Finally
            If rkRegKey IsNot Nothing Then rkRegKey.Close()
        End Try
    End Function

#Region "HKLU storage of right side preferences "
    '...Following are methods to address HKLU storage for various preferences....
    Public Function GetKeyValueHKLU(ByVal KeyName As String, ByVal SubKeyEntry As String) As String
        Dim rkRegKey As RegistryKey
        Dim strKeyVal As String
        Try
            ' These read and write under Registry.LocalMachine, so the values are shared by every
            ' user of the machine. The key is opened read-only, so a user who may not write there
            ' can still read; a missing key gives "".
            rkRegKey = Registry.LocalMachine.OpenSubKey(KeyName)
            strKeyVal = rkRegKey.GetValue(SubKeyEntry, "").ToString
            Return strKeyVal
        Catch ex As NullReferenceException
            Return ""
        Finally
            If rkRegKey IsNot Nothing Then rkRegKey.Close()
        End Try
    End Function

    Public Function SetKeyValueHKLU(ByVal KeyName As String, ByVal SubKeyEntry As String, ByVal SubKeyValue As String) As Boolean
        'This will update preference settings
        Dim rkRegKey As RegistryKey
        Try
            ' Writing under LocalMachine needs write access to that hive; without it the call
            ' fails and False is returned.
            rkRegKey = Registry.LocalMachine.CreateSubKey(KeyName)
            rkRegKey.SetValue(SubKeyEntry, SubKeyValue)
            Return True
        Catch
            Return False
        Finally
            If rkRegKey IsNot Nothing Then rkRegKey.Close()
        End Try
    End Function
#End Region

End Module
