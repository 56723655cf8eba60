' Wraps the .NET RegistryKey API to read, write and delete registry keys and values, and to
' register a file type with its shell verbs. Each instance keeps a current location (hive, section
' path and value name), a value type and a default. ClassKey, SectionKey, ValueKey, ValueType and
' DefaultProp set these, and then Value, KeyExists, CreateKey, DeleteKey, DeleteValue and the
' Enumerate methods act on them. Each access to the registry goes through pBaseKey, which opens
' the hive (on Machine when one is named), and through pOpenKey, which opens the section below it.
' ValueEx and DeleteValueEx set the location and act in one call, and the association routines
' write under HKEY_CLASSES_ROOT through pSetClassValue, leaving the location where they last
' wrote.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.VisualBasic

''*******************************************************************************************************
''*  Name:	Class			-	cRegistry
''*	Description	: This class will provide members to access system registry
''*******************************************************************************************************

Public NotInheritable Class cRegistry
    'HKEY Constants
    Public Enum EHive
        ''' <summary>
        ''' The values are the Win32 predefined hive handles, and pBaseKey casts them straight to
        ''' RegistryHive, whose members use the same numbers (HKEY_CURRENT_USER = &amp;H80000001 is
        ''' RegistryHive.CurrentUser).
        ''' </summary>
        [HKEY_CLASSES_ROOT] = &H80000000
        [HKEY_CURRENT_USER] = &H80000001
        [HKEY_LOCAL_MACHINE] = &H80000002
        [HKEY_USERS] = &H80000003
    End Enum

    'Registry Types
    Public Enum EReg
        ''' <summary>
        ''' ValueType picks how Value converts what it reads and which RegistryValueKind it writes.
        ''' It does not have to match the kind actually stored in the registry.
        ''' </summary>
        [REG_NONE] = (0)    'Unspecified Data
        [REG_SZ] = (1)    'String Data
        [REG_EXPAND_SZ] = (2)    'String Data with %Environment% Variables
        [REG_BINARY] = (3)    'Binary Data
        [REG_DWORD] = (4)    'Double Word 4 Byte
        ''' <summary>
        ''' This has the same number as REG_DWORD, so the two fall into one case in every Select on
        ''' ValueType.
        ''' </summary>
        [REG_DWORD_LITTLE_ENDIAN] = (4)    'Double Word 4 Byte
        ''' <summary>
        ''' Value writes this type as a byte-swapped REG_DWORD and swaps it back on reading; see
        ''' SwapEndian.
        ''' </summary>
        [REG_DWORD_BIG_ENDIAN] = (5)    'Double Word 4 Byte
        [REG_LINK] = (6)    'Symbolic Link
        [REG_MULTI_SZ] = (7)    'Multiple Strings
        [REG_RESOURCE_LIST] = (8)    'Unspecified Resource List
        [REG_FULL_RESOURCE_DESCRIPTOR] = (9)    'Resource List in Hardware Description
        [REG_RESOURCE_REQUIREMENTS_LIST] = (10) 'Resource List in Hardware Description
    End Enum

    'API Constants
    Private Const [KEY_QUERY_VALUE] = &H1
    Private Const [KEY_SET_VALUE] = &H2
    Private Const [KEY_CREATE_SUB_KEY] = &H4
    Private Const [KEY_ENUMERATE_SUB_KEYS] = &H8
    Private Const [KEY_NOTIFY] = &H10
    Private Const [KEY_CREATE_LINK] = &H20
    Private Const [KEY_ALL_ACCESS] = &H3F

    Private Const [REG_OPTION_NON_VOLATILE] = 0
    Private Const [REG_OPTION_VOLATILE] = &H1
    Private Const [REG_CREATED_NEW_KEY] = &H1
    Private Const [REG_OPENED_EXISTING_KEY] = &H2
    Private Const [STANDARD_RIGHTS_ALL] = &H1F0000
    Private Const [SPECIFIC_RIGHTS_ALL] = &HFFFF
    Private Const [ERROR_SUCCESS] = 0
    Private Const [ERROR_FILE_NOT_FOUND] = 2
    Private Const [ERROR_ACCESS_DENIED] = 5
    Private Const [ERROR_INVALID_DATA] = 13
    Private Const [ERROR_MORE_DATA] = 234
    Private Const [ERROR_NO_MORE_ITEMS] = 259
    Private Const [ERROR_BADKEY] = 1010

    'API Structures
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure FileTime
        Public dwLowDateTime As Integer
        Public dwHighDateTime As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure SECURITY_ATTRIBUTES
        Public nLength As Integer
        Public lpSecurityDescriptor As Integer
        Public bInheritHandle As Boolean
    End Structure

    'API Declarations
    Private Declare Auto Function RegOpenKeyEx Lib "advapi32" (ByVal hKey As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpSubKey As String, _
                             ByVal ulOptions As Integer, _
                             ByVal samDesired As Integer, _
                             ByRef phkResult As Integer) As Integer

    Private Declare Auto Function RegSetValueEx Lib "advapi32" (ByVal hKey As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpValueName As String, _
                             ByVal reserved As Integer, _
                             ByVal dwType As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal szData As String, _
                             ByVal cbData As Integer) As Integer

    Private Declare Auto Function RegSetValueEx Lib "advapi32" (ByVal hKey As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpValueName As String, _
                             ByVal reserved As Integer, _
                             ByVal dwType As Integer, _
                             ByRef szData As Integer, _
                             ByVal cbData As Integer) As Integer

    Private Declare Auto Function RegSetValueEx Lib "advapi32" (ByVal hKey As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpValueName As String, _
                             ByVal reserved As Integer, _
                             ByVal dwType As Integer, _
                             ByRef szData() As Byte, _
                             ByVal cbData As Integer) As Integer

    Private Declare Auto Function RegCloseKey Lib "advapi32" (ByVal hKey As Integer) As Integer

    Private Declare Auto Function RegQueryValueEx Lib "advapi32" (ByVal hKey As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpValueName As String, _
                             ByVal lpReserved As Integer, _
                             ByRef lpType As Integer, _
                             ByVal szData As StringBuilder, _
                             ByRef lpcbData As Integer) As Integer

    Private Declare Auto Function RegQueryValueEx Lib "advapi32" (ByVal hKey As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpValueName As String, _
                             ByVal lpReserved As Integer, _
                             ByRef lpType As Integer, _
                             ByVal szData As Integer, _
                             ByRef lpcbData As Integer) As Integer

    Private Declare Auto Function RegQueryValueEx Lib "advapi32" (ByVal hKey As Integer, _
                             ByVal lpValueName As String, _
                             ByVal lpReserved As Integer, _
                             ByRef lpType As Integer, _
                             ByVal szData() As Byte, _
                             ByRef lpcbData As Integer) As Integer

    Private Declare Auto Function RegCreateKeyEx Lib "advapi32" (ByVal hKey As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpSubKey As String, _
                             ByVal reserved As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpClass As String, _
                             ByVal dwOptions As Integer, _
                             ByVal samDesired As Integer, _
                             ByRef lpSecurityAttributes As IntPtr, _
                             ByRef phkResult As Integer, _
                             ByRef lpdwDisposition As Integer) As Integer


    Private Declare Auto Function RegEnumKey Lib "advapi32" (ByVal hKey As Integer, _
                             ByVal dwIndex As Integer, _
                             ByVal lpName As StringBuilder, _
                             ByVal cbName As Integer) As Integer

    Private Declare Auto Function RegEnumValue Lib "advapi32" (ByVal hKey As Integer, _
                             ByVal dwIndex As Integer, _
                             ByVal lpValueName As StringBuilder, _
                             ByVal lpcbValueName As Integer, _
                             ByVal lpReserved As Integer, _
                             ByVal lpType As Integer, _
                             ByVal lpData As Integer, _
                             ByVal lpcbData As Integer) As Integer

    Private Declare Auto Function RegConnectRegistry Lib "advapi32" (<MarshalAs(UnmanagedType.LPTStr)> ByVal lpMachineName As String, _
                             ByVal hKey As Integer, _
                             ByVal phKey As Integer) As Integer

    Private Declare Auto Function RegQueryInfoKey Lib "advapi32" (ByVal hKey As Integer, _
                             ByVal lpClass As String, _
                             ByVal lpcbClass As Integer, _
                             ByVal lpReserved As Integer, _
                             ByVal lpcSubKeys As Integer, _
                             ByVal lpcbMaxSubKeyLen As Integer, _
                             ByVal lpcbMaxClassLen As Integer, _
                             ByVal lpcValues As Integer, _
                             ByVal lpcbMaxValueNameLen As Integer, _
                             ByVal lpcbMaxValueLen As Integer, _
                             ByVal lpcbSecurityDescriptor As Integer, _
                             ByVal lpftLastWriteTime As FileTime) As Integer

    Private Declare Auto Function RegDeleteKey Lib "advapi32" (ByVal hKey As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpSubKey As String) As Integer


    Private Declare Auto Function RegDeleteValue Lib "advapi32" (ByVal hKey As Integer, _
                             <MarshalAs(UnmanagedType.LPTStr)> ByVal lpValueName As String) As Integer


    'Private Member
    Private m_hClassKey As Integer
    ''' <summary>
    ''' Path below the hive, with backslashes for nested keys; Nothing or empty means the hive key
    ''' itself to pOpenKey and to the Value setter.
    ''' </summary>
    Private m_sSectionKey As String
    Private m_sValueKey As String
    ''' <summary>
    ''' Holds the last value read by Value's getter. It is cleared at the start of each read, so a
    ''' missing value is never taken from an earlier read.
    ''' </summary>
    Private m_vValue As Object
    Private m_vDefault As Object
    ''' <summary>
    ''' Starts at REG_NONE (0), for which Value returns what was read unconverted and writes through
    ''' the Case Else branch.
    ''' </summary>
    Private m_eValueType As EReg
    ''' <summary>
    ''' Nothing or empty selects the local registry; any other name goes to OpenRemoteBaseKey.
    ''' </summary>
    Private m_sMachine As String

    'Public property Machine
    Public Property Machine() As String
        Get
            Return m_sMachine
        End Get
        Set(ByVal Value As String)
            m_sMachine = Value
        End Set
    End Property


    '***************************************************************************
    'Routine for determining if a key or value exists
    Public ReadOnly Property KeyExists() As Boolean
        Get
            ' Only SectionKey is tested and ValueKey plays no part. With an empty SectionKey,
            ' pOpenKey returns the hive itself, so the answer is True.
            Dim oKey As RegistryKey = pOpenKey(False)
            If oKey Is Nothing Then Return False
            ' The key was opened only to test that it exists, so it is closed at once.
            oKey.Close()
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The root key of ClassKey (EHive numbers are RegistryHive's), on Machine when one is named.
    ''' Mono has no remote registry: there OpenRemoteBaseKey fails as the platform does.
    ''' </summary>
    Private Function pBaseKey() As RegistryKey
        ' Each call opens a fresh handle to the hive. RegistryView.Default gives the view that
        ' matches the running process, so a 32-bit process on 64-bit Windows sees the redirected
        ' keys.
        If String.IsNullOrEmpty(m_sMachine) Then Return RegistryKey.OpenBaseKey(CType(m_hClassKey, RegistryHive), RegistryView.Default)
        Return RegistryKey.OpenRemoteBaseKey(CType(m_hClassKey, RegistryHive), m_sMachine)
    End Function

    ''' <summary>
    ''' SectionKey opened under ClassKey, Nothing when it is missing.
    ''' </summary>
    Private Function pOpenKey(ByVal bWritable As Boolean) As RegistryKey
        ' With no SectionKey the hive itself is returned, never Nothing. Otherwise OpenSubKey
        ' returns Nothing for a missing path, which the callers test for (DeleteValue does so
        ' through the exception that then follows).
        If String.IsNullOrEmpty(m_sSectionKey) Then Return pBaseKey()
        Return pBaseKey().OpenSubKey(m_sSectionKey, bWritable)
    End Function

    '***************************************************************************
    'Routines for managing Registry Keys
    '***************************************************************************

    '***************************************************************************
    'Routine for creating a new Registry key
    Public Function CreateKey() As Boolean
        Try
            ' CreateSubKey opens the key when it already exists and creates every missing level of
            ' a nested path, so True can also mean the key was already there. The handle is closed
            ' straight away. Any exception, such as a refused write or a Nothing SectionKey,
            ' becomes False.
            pBaseKey().CreateSubKey(m_sSectionKey).Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '***************************************************************************
    'Routine for Deleting a Registry key
    Public Function DeleteKey() As Boolean
        ' like RegDeleteKey, False for a missing key or one that still has subkeys
        Try
            pBaseKey().DeleteSubKey(m_sSectionKey)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '***************************************************************************
    'Routine for Deleting a Registry value
    Public Function DeleteValue() As Boolean
        Try
            ' When SectionKey is missing, oKey is Nothing and the call on it throws; a missing
            ' value makes RegistryKey.DeleteValue throw as well. Both land in the Catch, so False
            ' covers a missing key, a missing value and a refused write alike.
            Using oKey As RegistryKey = pOpenKey(True)
                oKey.DeleteValue(m_sValueKey)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Return/Set a value for a given key / value pair
    Public Property Value() As Object
        Get
            ' a missing key or value gives DefaultProp
            m_vValue = Nothing
            ' The key is opened read-only, and DoNotExpandEnvironmentNames keeps %name% text as
            ' stored so the REG_EXPAND_SZ case below expands it itself.
            Using oKey As RegistryKey = pOpenKey(False)
                If oKey IsNot Nothing Then m_vValue = oKey.GetValue(m_sValueKey, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames)
            End Using
            ' A missing key or value returns DefaultProp exactly as it was given, without the
            ' conversion below.
            If m_vValue Is Nothing Then Return m_vDefault
            Select Case m_eValueType
                ' Conversion follows ValueType, not the stored kind. A REG_SZ value "12" read with
                ' ValueType REG_DWORD comes back as 12 through CInt, while text that is not a
                ' number raises InvalidCastException.
                Case EReg.REG_DWORD
                    Return CInt(m_vValue)
                Case EReg.REG_DWORD_BIG_ENDIAN
                    ' Windows gives a type 5 value as its four bytes
                    If TypeOf m_vValue Is Byte() Then m_vValue = BitConverter.ToInt32(m_vValue, 0)
                    ' Worked example on a little-endian machine: stored bytes 00 00 01 02 are read
                    ' by BitConverter as &H02010000 and swapped to &H00000102 = 258. A value this
                    ' class wrote comes back as an Integer (type 4), so it skips the byte step and
                    ' is only swapped back.
                    Return SwapEndian(CInt(m_vValue))
                Case EReg.REG_SZ
                    Return CStr(m_vValue)
                Case EReg.REG_EXPAND_SZ
                    ' expanded here, as ExpandEnvironmentStrings would (Mono's registry loses text after a %name%)
                    Return Environment.ExpandEnvironmentVariables(CStr(m_vValue))
            End Select
            ' Every other ValueType, such as REG_BINARY or REG_MULTI_SZ, returns the object
            ' GetValue gave (Byte(), String() and so on) unconverted.
            Return m_vValue
        End Get
        Set(ByVal vData As Object)
            ' SectionKey is made as needed
            Using oKey As RegistryKey = If(String.IsNullOrEmpty(m_sSectionKey), pBaseKey(), pBaseKey().CreateSubKey(m_sSectionKey))
                ' With no SectionKey the value goes on the hive key itself. This setter has no
                ' Try, so a failed open or write raises to the caller.
                Select Case m_eValueType
                    Case EReg.REG_DWORD
                        oKey.SetValue(m_sValueKey, CInt(vData), RegistryValueKind.DWord)
                    ' Round trip: writing 258 stores SwapEndian(258) = &H02010000 as a DWORD, and
                    ' the getter swaps it back to 258.
                    Case EReg.REG_DWORD_BIG_ENDIAN
                        ' RegistryValueKind has no type 5: the swapped Integer holds the big-endian bytes
                        oKey.SetValue(m_sValueKey, SwapEndian(CInt(vData)), RegistryValueKind.DWord)
                    Case EReg.REG_SZ, EReg.REG_EXPAND_SZ
                        ' REG_SZ and REG_EXPAND_SZ share their numbers with RegistryValueKind
                        ' (String = 1, ExpandString = 2), so the cast picks the matching kind.
                        ' CStr turns a number into its text first.
                        oKey.SetValue(m_sValueKey, CStr(vData), CType(m_eValueType, RegistryValueKind))
                    Case Else
                        ' REG_BINARY (Byte()), REG_MULTI_SZ (String()) and REG_NONE carry RegistryValueKind's numbers
                        oKey.SetValue(m_sValueKey, vData, CType(m_eValueType, RegistryValueKind))
                End Select
            End Using
        End Set
    End Property

    '***************************************************************************
    'Routine for retrieving Key Values in the given Key / Section            *
    Public Function EnumerateValues(ByRef sKeyNames() As String, ByRef iKeyCount As Integer) As Boolean
        ' sKeyNames and iKeyCount are written only on success, so False (a missing SectionKey)
        ' leaves the caller's variables as they were. An existing key with no values gives an
        ' empty array, a count of 0 and True.
        Using oKey As RegistryKey = pOpenKey(False)
            If oKey Is Nothing Then Return False
            sKeyNames = oKey.GetValueNames
        End Using
        iKeyCount = sKeyNames.Length
        Return True
    End Function
    '***************************************************************************
    'Routine for retrieving Sub Keys in the given Key / Section
    Public Function EnumerateSections(ByRef sSect() As String, _
                                        ByRef iSectCount As Integer) As Boolean
        ' This follows the same contract as EnumerateValues, returning only the names of the key's
        ' immediate subkeys.
        Using oKey As RegistryKey = pOpenKey(False)
            If oKey Is Nothing Then Return False
            sSect = oKey.GetSubKeyNames
        End Using
        iSectCount = sSect.Length
        Return True
    End Function

    '************************************************************************************************
    'Routine for setting the Class Key value for easy referece of the base key
    Private Sub pSetClassValue(ByVal sValue As String)
        ' ClassKey stays at HKEY_CLASSES_ROOT and ValueType at REG_SZ after this returns, so later
        ' calls on the instance act there until they are set again.
        m_hClassKey = EHive.HKEY_CLASSES_ROOT
        m_eValueType = EReg.REG_SZ
        ' Writes at the current SectionKey and ValueKey, creating the key as needed. An empty
        ' ValueKey sets the key's default value.
        Value = sValue
    End Sub
    '************************************************************************************************
    'Routine ot create EXE association to the registry
    Public Sub CreateEXEAssociation(ByVal sExePath As String, ByVal sClassName As String, _
            ByVal sClassDescription As String, ByVal sAssociation As String, _
            Optional ByVal sOpenMenuText As String = "&Open", _
            Optional ByVal bSupportPrint As Boolean = False, _
            Optional ByVal sPrintMenuText As String = "&Print", _
            Optional ByVal bSupportNew As Boolean = False, _
            Optional ByVal sNewMenuText As String = "&New", _
            Optional ByVal bSupportInstall As Boolean = False, _
            Optional ByVal sInstallMenuText As String = Nothing, _
            Optional ByVal lDefaultIconIndex As Integer = -1)
        ' .ext names the class; the class has its description, icon and shell verbs
        If Not sExePath.StartsWith("""") Then sExePath = """" & sExePath & """"
        ' An empty ValueKey sends each write below to a key's default value; only the ShellNew
        ' step names its own value, and it restores this afterwards.
        m_sValueKey = ""
        m_sSectionKey = "." & sAssociation
        ' Worked example with sExePath C:\App\app.exe, class App.Doc and association abc:
        ' HKCR\.abc = App.Doc, HKCR\App.Doc = the description, App.Doc\shell\open = &Open and
        ' App.Doc\shell\open\command = "C:\App\app.exe" "%1".
        pSetClassValue(sClassName)
        ' SectionKey switches from the extension key to the class key. Value's setter has no Try,
        ' so a refused write under HKEY_CLASSES_ROOT raises out of here and leaves the entries
        ' written before it in place.
        m_sSectionKey = sClassName
        pSetClassValue(sClassDescription)
        ' Each verb goes through CreateAdditionalEXEAssociations as one verb/text/command triple;
        ' print adds /p and install adds /a before the quoted %1.
        CreateAdditionalEXEAssociations(sClassName, "open", sOpenMenuText, sExePath & " ""%1""")
        If bSupportPrint Then CreateAdditionalEXEAssociations(sClassName, "print", sPrintMenuText, sExePath & " /p ""%1""")
        ' When no install text is given, it becomes &Install plus the extension, for example
        ' &Install abc.
        If bSupportInstall Then CreateAdditionalEXEAssociations(sClassName, "add", If(sInstallMenuText, "&Install " & sAssociation), sExePath & " /a ""%1""")
        If bSupportNew Then
            ' ShellNew sits under the extension key, not under the class key.
            m_sSectionKey = "." & sAssociation & "\ShellNew"
            m_sValueKey = "NullFile"
            pSetClassValue("")
            m_sValueKey = ""
        End If
        ' The default of -1 writes no icon; an index of 0 or more writes, for example,
        ' "C:\App\app.exe",0 to App.Doc\DefaultIcon.
        If lDefaultIconIndex > -1 Then
            m_sSectionKey = sClassName & "\DefaultIcon"
            pSetClassValue(sExePath & "," & lDefaultIconIndex)
        End If
    End Sub

    '************************************************************************************************
    'Routine to create additional EXE association
    Public Sub CreateAdditionalEXEAssociations(ByVal sClassName As String, ByVal ParamArray vItems() As Object)
        ' vItems runs in threes: verb, menu text, command
        m_sValueKey = ""
        ' Only whole triples are written. With 7 items the loop runs for i = 0 and 3 and the
        ' seventh item is ignored; fewer than 3 items write nothing.
        For i As Integer = 0 To vItems.Length - 3 Step 3
            ' The verb's key holds the menu text as its default value.
            m_sSectionKey = sClassName & "\shell\" & vItems(i)
            pSetClassValue(vItems(i + 1))
            ' Appending command makes it a subkey of this verb, where the command line is written
            ' as the default value.
            m_sSectionKey &= "\command"
            pSetClassValue(vItems(i + 2))
        Next
    End Sub
    '
    'Property to set or retrieve the registry value type
    Public Property ValueType() As EReg
        Get
            Return m_eValueType
        End Get
        Set(ByVal eReg As EReg)
            m_eValueType = eReg
        End Set
    End Property

    'Property to set or retrieve the Class Key
    Public Property ClassKey() As EHive
        Get
            Return m_hClassKey
        End Get
        Set(ByVal vData As EHive)
            m_hClassKey = vData
        End Set
    End Property
    '
    'Property to set or retrieve the Section Key
    Public Property SectionKey() As String
        Get
            Return m_sSectionKey
        End Get
        Set(ByVal sSectionKey As String)
            m_sSectionKey = sSectionKey
        End Set
    End Property

    'Return/Set a value for a given key / value pair
    Default Public Property ValueEx(ByVal ClassKey As EHive, ByVal SectionKey As String, ByVal ValueKey As String, ByVal ValueType As EReg, ByVal DefaultVal As Object) As Object
        Get
            ' The five settings stay on the instance after the call, so a plain Value read or
            ' write afterwards uses the same location, type and default.
            Me.ClassKey = ClassKey
            Me.SectionKey = SectionKey
            Me.ValueKey = ValueKey
            Me.ValueType = ValueType
            Me.DefaultProp = DefaultVal
            ' Example: reg(EHive.HKEY_CURRENT_USER, "Software\Demo", "Count", EReg.REG_DWORD, 0)
            ' returns 0 while that value is missing.
            Return Value
        End Get
        Set(ByVal vData As Object)
            ' DefaultVal has no effect on the write but is still stored as DefaultProp.
            Me.ClassKey = ClassKey
            Me.SectionKey = SectionKey
            Me.ValueKey = ValueKey
            Me.ValueType = ValueType
            Me.DefaultProp = DefaultVal
            Value = vData
        End Set
    End Property

    'Property to set or retrieve the Value Key
    Public Property ValueKey() As String
        Get
            Return m_sValueKey
        End Get
        Set(ByVal sValueKey As String)
            m_sValueKey = sValueKey
        End Set
    End Property

    'Property to set or retrieve the default value
    Public Property DefaultProp() As Object
        Get
            Return m_vDefault
        End Get
        Set(ByVal vDefault As Object)
            m_vDefault = vDefault
        End Set
    End Property

    ''' <summary>
    ''' The shifts are signed, so &gt;&gt; copies the sign bit and the masks keep it out. Example
    ''' &amp;H80000001: dw &lt;&lt; 24 gives &amp;H01000000, the two middle terms give 0 and (dw
    ''' &gt;&gt; 24) And &amp;HFF gives &amp;H80, for a result of &amp;H01000080.
    ''' </summary>
    Private Function SwapEndian(ByVal dw As Integer) As Integer
        ' byte order reversed, e.g. &H12345678 to &H78563412
        Return (dw << 24) Or ((dw And &HFF00) << 8) Or ((dw >> 8) And &HFF00) Or ((dw >> 24) And &HFF)
    End Function


    '*********************************************************************
    'Name		:DeleteValueEx()
    'Description:Delete the given value from the regsitry.
    Public Sub DeleteValueEx(ByVal ClassKey As EHive, ByVal SectionKey As String, ByVal ValueKey As String)
        ' The location stays set after the call. DeleteValue's Boolean is not passed on, so
        ' callers cannot tell a deletion from a missing value.
        Me.ClassKey = ClassKey
        Me.SectionKey = SectionKey
        Me.ValueKey = ValueKey
        DeleteValue()
    End Sub


End Class
