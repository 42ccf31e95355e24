Imports System.Reflection
Imports Microsoft.VisualBasic
Imports System.Security.Permissions
Imports Microsoft.Win32

''' <summary>
''' Keeps application settings as named registry values; each public function rebuilds the same hive
''' and subkey from JK_Rejestry_CurrentUser and the executing assembly's name, so the values written
''' by Rejestr_Zapisz are the ones read, tested and deleted by the other three.
''' </summary>
Public Module JK_Rejestry

    '    ===========================================================
    '            HKEY_CLASSES_ROOT
    '            HKEY_CURRENT_USER
    '            HKEY_LOCAL_MACHINE
    '            HKEY_USERS
    '            HKEY_PERFORMANCE_DATA
    '            HKEY_CURRENT_CONFIG

    Private JK_Rejestry_Path As String = "GarlaTo"
    ''' <summary>
    ''' Read on every call, not cached: for an assembly named App, True targets
    ''' HKEY_CURRENT_USER\GarlaTo\App and False targets HKEY_LOCAL_MACHINE\SOFTWARE\GarlaTo\App, so
    ''' changing it between calls switches to a different store.
    ''' </summary>
    Public JK_Rejestry_CurrentUser As Boolean = True ' automat użytkownik "HKEY_CURRENT_USER"

    ''' <summary>
    ''' Returns False instead of throwing when the key does not exist (OpenSubKey gives Nothing, so
    ''' the DeleteValue call fails) or when the value is absent, since DeleteValue throws for a
    ''' missing name.
    ''' </summary>
    Public Function Rejestr_Usun(ByVal ValueName As String) As Boolean
        Dim ParentKeyHive As RegistryHive
        Dim SubKey As String = ""
        Dim RKey As RegistryKey

        If JK_Rejestry_CurrentUser = True Then '  "HKEY_CURRENT_USER"
            ParentKeyHive = RegistryHive.CurrentUser
            SubKey = JK_Rejestry_Path & "\" & Reflection.Assembly.GetExecutingAssembly.GetName.Name
        Else ' "HKEY_LOCAL_MACHINE"
            ParentKeyHive = RegistryHive.LocalMachine
            SubKey = "SOFTWARE\" & JK_Rejestry_Path & "\" & Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End If

        Try
            Dim myRegKey As RegistryKey = Oddaj_ParentKeyHive(ParentKeyHive)
            RKey = myRegKey.OpenSubKey(SubKey, True)
            RKey.DeleteValue(ValueName)

            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Creates the key on first write, so it is the only function here that works before any value
    ''' exists; SetValue picks the registry kind from the runtime type, e.g. an Integer becomes a
    ''' DWORD and a String an ordinary string value.
    ''' </summary>
    Public Function Rejestr_Zapisz(ByVal ValueName As String, ByVal Value As Object) As Boolean
        Dim ParentKeyHive As RegistryHive
        Dim SubKey As String = ""
        Dim RKey As RegistryKey

        If JK_Rejestry_CurrentUser = True Then '  "HKEY_CURRENT_USER"
            ParentKeyHive = RegistryHive.CurrentUser
            SubKey = JK_Rejestry_Path & "\" & Reflection.Assembly.GetExecutingAssembly.GetName.Name
        Else ' "HKEY_LOCAL_MACHINE"
            ParentKeyHive = RegistryHive.LocalMachine
            SubKey = "SOFTWARE\" & JK_Rejestry_Path & "\" & Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End If

        Try
            Dim myRegKey As RegistryKey = Oddaj_ParentKeyHive(ParentKeyHive)
            RKey = myRegKey.OpenSubKey(SubKey, True)
            If RKey Is Nothing Then
                RKey = myRegKey.CreateSubKey(SubKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If
            RKey.SetValue(ValueName, Value)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing key ends in the catch and returns an empty string, while an existing key without
    ''' the value returns Nothing, so callers checking for absence must handle both results.
    ''' </summary>
    Public Function Rejestr_Odczytaj(ByVal ValueName As String) As Object
        Dim ParentKeyHive As RegistryHive
        Dim SubKey As String = ""
        Dim RKey As RegistryKey

        If JK_Rejestry_CurrentUser = True Then '  "HKEY_CURRENT_USER"
            ParentKeyHive = RegistryHive.CurrentUser
            SubKey = JK_Rejestry_Path & "\" & Reflection.Assembly.GetExecutingAssembly.GetName.Name
        Else ' "HKEY_LOCAL_MACHINE"
            ParentKeyHive = RegistryHive.LocalMachine
            SubKey = "SOFTWARE\" & JK_Rejestry_Path & "\" & Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End If

        Try
            Dim myRegKey As RegistryKey = Oddaj_ParentKeyHive(ParentKeyHive)
            RKey = myRegKey.OpenSubKey(SubKey, True)

            Return RKey.GetValue(ValueName)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function Rejestr_Czy_jest(ByVal ValueName As String) As Boolean
        Dim ParentKeyHive As RegistryHive
        Dim SubKey As String = ""
        Dim RKey As RegistryKey

        If JK_Rejestry_CurrentUser = True Then '  "HKEY_CURRENT_USER"
            ParentKeyHive = RegistryHive.CurrentUser
            SubKey = JK_Rejestry_Path & "\" & Reflection.Assembly.GetExecutingAssembly.GetName.Name
        Else ' "HKEY_LOCAL_MACHINE"
            ParentKeyHive = RegistryHive.LocalMachine
            SubKey = "SOFTWARE\" & JK_Rejestry_Path & "\" & Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End If

        Try
            Dim myRegKey As RegistryKey = Oddaj_ParentKeyHive(ParentKeyHive)
            RKey = myRegKey.OpenSubKey(SubKey, True)
            ' An absent value returns False here, and a missing key throws on RKey and is caught
            ' as False too.
            If RKey.GetValue(ValueName) Is Nothing Then Return False

            Dim xx As Object = RKey.GetValueKind(ValueName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps the hive enum to the matching predefined root key; any hive not listed leaves Nothing,
    ''' which makes the caller's OpenSubKey throw into its catch, though this module only passes
    ''' CurrentUser or LocalMachine.
    ''' </summary>
    Private Function Oddaj_ParentKeyHive(ByVal ParentKeyHive As RegistryHive) As RegistryKey
        Dim Retval As RegistryKey = Nothing

        Select Case ParentKeyHive
            Case RegistryHive.ClassesRoot
                Retval = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                Retval = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                Retval = Registry.CurrentUser
            Case RegistryHive.LocalMachine
                Retval = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                Retval = Registry.PerformanceData
            Case RegistryHive.Users
                Retval = Registry.Users
        End Select

        Return Retval
    End Function

End Module
