' Holds installation and proxy settings in one shared XamCommonSettings instance and moves it to
' and from storage. The storage can be an XML file, a BinaryFormatter file, or the default value
' of a registry key. Files live under either the per-user ApplicationData folder or the
' machine-wide CommonApplicationData folder, in a company and product subfolder. Those names come
' from the executing assembly's attributes unless a product name is passed. Every Load method
' replaces Instance only after deserialization succeeds, and every Load and Save method returns an
' empty string on success, or the exception's message on failure, instead of throwing.
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Win32

Namespace WebUpdate
<Serializable()>
Public Class XamCommonSettings
    Public Property initInstallDir As String = ""
    Public Property databaseDir As String = ""
    Public Property initTempDir As String = ""
    Public Property initTempDrive As String = ""
    ''' <summary>
    ''' An upper bound of 2018 - 2000 = 18 gives 19 slots, indices 0 to 18, all Nothing until set; a
    ''' load replaces the whole array with whatever length was saved.
    ''' </summary>
    Public Property dataDir As String() = New String(2018 - 2000) {}
    Public Property sourceDir As String = ""
    Public Property serialKey As String = ""
    Public Property installDate As Date = Date.MinValue
    Public Property useProxy As Boolean = False
    Public Property proxyURL As String = ""
    Public Property proxyPort As String = ""
    Public Property companyName As String = ""
    Public Property productName As String = ""
    Public Property productVersion As String = ""
    Public Property userName As String = ""
    Public Property regKey As String = ""

    <NonSerialized()>
    Private Shared _instance As XamCommonSettings
    ' Singleton object.
    <XmlIgnore()>
    Public Shared Property Instance As XamCommonSettings
        Get
            ' Creates a default instance on first read when none is set; the Load methods
            ' overwrite it through the setter.
            If _instance Is Nothing Then
                _instance = New XamCommonSettings()
            End If
            Return XamCommonSettings._instance
        End Get
        Set
            _instance = Value
        End Set
    End Property

    ''' <summary>
    ''' Used by the binary loads. It maps only the full names of XamCommonSettings, String() and
    ''' Date to their types and ignores assemblyName; any other name throws SerializationException,
    ''' which the Load method catches and returns as its message.
    ''' </summary>
    Private NotInheritable Class SettingsBinder
        Inherits SerializationBinder

        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            If typeName = GetType(XamCommonSettings).FullName Then
                Return GetType(XamCommonSettings)
            End If
            If typeName = GetType(String()).FullName Then
                Return GetType(String())
            End If
            If typeName = GetType(Date).FullName Then
                Return GetType(Date)
            End If
            Throw New SerializationException("Unexpected type in settings data: " & typeName)
        End Function
    End Class


    Public Shared Function LoadFromXmlFile(Optional sProductName As String = "") As String
        Dim sError As String = ""
        Try
            Dim path As String = GetSettingPath(sProductName)
            ' A missing file throws FileNotFoundException, whose message becomes the return value
            ' while Instance keeps its previous object.
            Using sr As New StreamReader(path, New UTF8Encoding(False))
                Dim serializer As New XmlSerializer(GetType(XamCommonSettings))
                XamCommonSettings.Instance = DirectCast(serializer.Deserialize(sr), XamCommonSettings)
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            ' Assigning the function name in Finally sets the return value on both paths: an empty
            ' string after success, or the caught message after a failure.
            LoadFromXmlFile = sError
        End Try
    End Function

    Public Shared Function LoadFromCommonXmlFile(Optional sProductName As String = "") As String
        Dim sError As String = ""
        Try
            Dim path As String = GetSettingCommonPath(sProductName)
            Using sr As New StreamReader(path, New UTF8Encoding(False))
                Dim serializer As New XmlSerializer(GetType(XamCommonSettings))
                XamCommonSettings.Instance = DirectCast(serializer.Deserialize(sr), XamCommonSettings)
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            LoadFromCommonXmlFile = sError
        End Try
    End Function

    Public Shared Function SaveToXmlFile(Optional sProductName As String = "") As String
        Dim sError As String = ""
        Try
            Dim path As String = GetSettingPath(sProductName)
            ' Append False overwrites any existing file, and UTF8Encoding(False) writes no byte
            ' order mark.
            Using sw As New StreamWriter(path, False, New UTF8Encoding(False))
                Dim serializer As New XmlSerializer(GetType(XamCommonSettings))
                serializer.Serialize(sw, XamCommonSettings.Instance)
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            SaveToXmlFile = sError
        End Try
    End Function

    Public Shared Function SaveToCommonXmlFile(Optional sProductName As String = "") As String
        Dim sError As String = ""
        Try
            Dim path As String = GetSettingCommonPath(sProductName)
            Using sw As New StreamWriter(path, False, New UTF8Encoding(False))
                Dim serializer As New XmlSerializer(GetType(XamCommonSettings))
                serializer.Serialize(sw, XamCommonSettings.Instance)
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            SaveToCommonXmlFile = sError
        End Try
    End Function


    Public Shared Function LoadFromBinaryFile(Optional sProductName As String = "") As String
        Dim sError As String = ""
        Try
            Dim path As String = GetSettingPath(sProductName)
            Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
                Dim formatter As New BinaryFormatter()
                ' The binder is set before Deserialize, so type names in the stream resolve
                ' through SettingsBinder.
                formatter.Binder = New SettingsBinder()
                XamCommonSettings.Instance = DirectCast(formatter.Deserialize(stream), XamCommonSettings)
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            LoadFromBinaryFile = sError
        End Try
    End Function

    Public Shared Function LoadFromCommonBinaryFile(Optional sProductName As String = "") As String
        Dim sError As String = ""
        Try
            Dim path As String = GetSettingCommonPath(sProductName)
            Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
                Dim formatter As New BinaryFormatter()
                formatter.Binder = New SettingsBinder()
                XamCommonSettings.Instance = DirectCast(formatter.Deserialize(stream), XamCommonSettings)
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            LoadFromCommonBinaryFile = sError
        End Try
    End Function

    Public Shared Function SaveToBinaryFile(Optional sProductName As String = "") As String
        Dim sError As String = ""
        Try
            Dim path As String = GetSettingPath(sProductName)
            ' FileMode.Create truncates an existing file; the save needs no binder because a
            ' binder only affects how types are resolved on read.
            Using stream As New FileStream(path, FileMode.Create, FileAccess.Write)
                Dim formatter As New BinaryFormatter()
                formatter.Serialize(stream, XamCommonSettings.Instance)
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            SaveToBinaryFile = sError
        End Try
    End Function

    Public Shared Function SaveToCommonBinaryFile(Optional sProductName As String = "") As String
        Dim sError As String = ""
        Try
            Dim path As String = GetSettingCommonPath(sProductName)
            Using stream As New FileStream(path, FileMode.Create, FileAccess.Write)
                Dim formatter As New BinaryFormatter()
                formatter.Serialize(stream, XamCommonSettings.Instance)
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            SaveToCommonBinaryFile = sError
        End Try
    End Function

    Public Shared Function LoadFromRegistry() As String
        Dim sError As String = ""
        Try
            Using reg As RegistryKey = GetSettingRegistry()
                Dim formatter As New BinaryFormatter()
                formatter.Binder = New SettingsBinder()
                ' Reads the key's default value; if it is absent, GetValue gives Nothing, the
                ' MemoryStream constructor throws, and that message is returned.
                Dim buffer As Byte() = DirectCast(reg.GetValue(""), Byte())
                Using stream = New MemoryStream(buffer, False)
                    XamCommonSettings.Instance = DirectCast(formatter.Deserialize(stream), XamCommonSettings)
                End Using
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            LoadFromRegistry = sError
        End Try
    End Function

    Public Shared Function SaveToRegistry() As String
        Dim sError As String = ""
        Try
            ' Serializes into memory first, so the registry key is opened and written only after
            ' serialization succeeds.
            Using stream = New MemoryStream()
                Dim formatter As New BinaryFormatter()
                formatter.Serialize(stream, XamCommonSettings.Instance)

                Using reg As RegistryKey = GetSettingRegistry()
                    reg.SetValue("", stream.ToArray())
                End Using
            End Using
        Catch ex As Exception
            sError = ex.Message
        Finally
            SaveToRegistry = sError
        End Try
    End Function

    Private Shared Function GetSettingPath(Optional sProductName As String = "") As String
        Dim info As New AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        ' Example: with an empty sProductName, company C and product P, the folder is
        ' ApplicationData\C\P and the file inside it is PCommonSettings.config. CreateDirectory
        ' makes any missing levels and does nothing when the folder already exists.
        Dim dir As String = Path.Combine(Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), info.CompanyName), CStr(IIf(sProductName <> "", sProductName, info.ProductName)))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, CStr(IIf(sProductName <> "", sProductName, info.ProductName) + "CommonSettings.config"))
    End Function

    Private Shared Function GetSettingCommonPath(Optional sProductName As String = "") As String
        Dim info As New AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        ' Same layout as GetSettingPath, but rooted at CommonApplicationData, which all users of
        ' the machine share.
        Dim dir As String = Path.Combine(Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), info.CompanyName), CStr(IIf(sProductName <> "", sProductName, info.ProductName)))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, CStr(IIf(sProductName <> "", sProductName, info.ProductName) + "CommonSettings.config"))
    End Function

    Friend Shared Function GetSettingRegistry() As RegistryKey
        Dim _assembly As AssemblyInfo = New AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        ' Builds Software\Company\Product under HKEY_LOCAL_MACHINE; on Windows
        ' DirectorySeparatorChar is a backslash, which is also the registry's path separator.
        ' Unlike the file paths, this path takes no product name override.
        Dim subKey As String = "Software" & Path.DirectorySeparatorChar & _assembly.CompanyName & Path.DirectorySeparatorChar & _assembly.ProductName
        ' CreateSubKey opens the key if it exists or creates it, and returns it writable; callers
        ' dispose it in a Using block.
        Dim reg As RegistryKey = Global.Microsoft.Win32.Registry.LocalMachine.CreateSubKey(subKey)
        Return reg
    End Function
End Class
End Namespace
