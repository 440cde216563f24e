Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Strings

Friend Class Registry

    Private Structure GUID
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> Friend Bytes As Byte()
    End Structure



    Private Declare Function CoCreateGuid Lib "OLE32.dll" (ByRef tGUID As GUID) As Integer
    ' '' note : you can use UUIDGEN.EXE in the PlatformSDK\bin folder to create those GUIDs for you ' '' too :-)
    Private Declare Unicode Function StringFromGUID2 Lib "OLE32.dll" (ByRef tGUID As GUID, ByVal lpszString As String, ByVal lMax As Integer) As Integer


    Friend Shared Function CreateGUIDStr() As String
        Dim str As String
        Dim tGuid As GUID
        Dim StrG As String
        ' A braced GUID is 38 characters plus the terminating null, so a successful
        ' StringFromGUID2 call returns 39 and Left keeps 38. The 78-character buffer is more
        ' than that call needs; it is passed as Unicode, the text StringFromGUID2 writes.
        ReDim tGuid.Bytes(15)
        StrG = Space(78)
        CoCreateGuid(tGuid)
        Dim lresult As Integer = StringFromGUID2(tGuid, StrG, Len(StrG))
        ' The count StringFromGUID2 returns includes the terminating null, which is why one is
        ' subtracted.
        str = Left(StrG, lresult - 1)

        Return str
    End Function

    Friend Enum RegistryRoot
        HKEY_CLASSES_ROOT = 1
        HKEY_CURRENT_USER = 2
        HKEY_LOCAL_MACHINE = 3
        HKEY_USERS = 4
    End Enum

    ''' <summary>
    ''' Returns DefaultValue when the section cannot be opened or does not exist, and when the
    ''' value is missing.
    ''' </summary>
    Friend Shared Function ReadRegistry(ByVal RegRoot As RegistryRoot, ByVal Section As String, ByVal Key As String, Optional ByVal DefaultValue As String = "") As String
        Dim oRootKey As Microsoft.Win32.RegistryKey
        Dim oSubKey As Microsoft.Win32.RegistryKey
        Dim result As String

        ' Any RegRoot outside 1 to 3, including 0, falls through to HKEY_USERS.
        Select Case RegRoot
            Case RegistryRoot.HKEY_CLASSES_ROOT
                oRootKey = Microsoft.Win32.Registry.ClassesRoot
            Case RegistryRoot.HKEY_CURRENT_USER
                oRootKey = Microsoft.Win32.Registry.CurrentUser
            Case RegistryRoot.HKEY_LOCAL_MACHINE
                oRootKey = Microsoft.Win32.Registry.LocalMachine
            Case Else ' '' default to HKEY_USERS
                oRootKey = Microsoft.Win32.Registry.Users
        End Select

        Try
            ' Opens the key read-only. An exception such as a permission failure is swallowed,
            ' and the caller gets DefaultValue.
            oSubKey = oRootKey.OpenSubKey(Section)
        Catch
            result = DefaultValue
            Return result
        End Try

        ' '' NOTE : Unlike the old VB6 Approach
        ' '' If the Value/Key you were looking for does not exist
        ' '' an error is returned. With the new Regsitry Class a value/key 
        ' '' that doesn't exist or a section that doesn't contain the value/key will
        ' '' not cause an error... You will nee to catch that on your own
        If oSubKey Is Nothing Then
            result = DefaultValue
        Else
            ' GetValue returns DefaultValue when the key exists but holds no value of that
            ' name.
            result = oSubKey.GetValue(Key, DefaultValue)
            oSubKey.Close()

        End If

        Return result

    End Function

    ''' <summary>
    ''' Failures are silent. If CreateSubKey throws, nothing is written and the caller is not
    ''' told.
    ''' </summary>
    Friend Shared Sub WriteRegistry(ByVal RegRoot As RegistryRoot, ByVal Section As String, ByVal Key As String, ByVal Value As String)
        Dim oRootKey As Microsoft.Win32.RegistryKey
        Dim oSubKey As Microsoft.Win32.RegistryKey

        Select Case RegRoot
            Case RegistryRoot.HKEY_CLASSES_ROOT
                oRootKey = Microsoft.Win32.Registry.ClassesRoot
            Case RegistryRoot.HKEY_CURRENT_USER
                oRootKey = Microsoft.Win32.Registry.CurrentUser
            Case RegistryRoot.HKEY_LOCAL_MACHINE
                oRootKey = Microsoft.Win32.Registry.LocalMachine
            Case Else ' '' default to HKEY_USERS
                oRootKey = Microsoft.Win32.Registry.Users
        End Select

        ' '' Get a RegistryKey Object that was created
        ' '' If the Key exists then it's returned 
        ' '' if it does't exist it's created and then returned
        Try
            ' Opens the key for writing, or creates it first along with any missing parent
            ' keys.
            oSubKey = oRootKey.CreateSubKey(Section)
        Catch
            Exit Sub
        End Try

        ' A Nothing value is stored as an empty string, so the value name still exists
        ' afterwards.
        If Value IsNot Nothing Then
            ' '' Now Set the value of the Key
            oSubKey.SetValue(Key, Value)
        Else
            oSubKey.SetValue(Key, "")
        End If
        ' '' flushes the changes and closes the Key
        oSubKey.Close()

    End Sub

    ' '' Save User Settings in a default Location
    ' '' HKEY_CURRENT_USER
    Friend Shared Sub SaveUserSettings(ByVal Section As String, ByVal SubSection As String, ByVal Key As String, ByVal Value As String)
        Dim sKey As String
        ' For example, Section "App" and SubSection "Fuzzy" give the key
        ' HKEY_CURRENT_USER\App\Fuzzy.
        sKey = Section & "\" & SubSection

        WriteRegistry(RegistryRoot.HKEY_CURRENT_USER, sKey, Key, Value)
    End Sub

    ' '' Get Settings from the default HKEY_CURRENT_USER Location
    Friend Shared Function GetUserSettings(ByVal Section As String, ByVal SubSection As String, ByVal Key As String, Optional ByVal DefaultValue As String = "") As String
        Dim sKey As String
        sKey = Section & "\" & SubSection

        Return ReadRegistry(RegistryRoot.HKEY_CURRENT_USER, sKey, Key, DefaultValue)
    End Function



End Class
