' Builds a plain-text report with the DTM assembly's product details, the current time, WMI
' operating system, hardware and display properties, and .NET Framework versions read from the
' registry. Retrieve is the only public entry point. It creates a fresh StringBuilder, runs the
' section writers in a fixed order, then disposes and clears the shared WMI cache and
' property-handler table. Each WMI report line is a template whose <Name> placeholders are
' replaced by values from the first instance of a WMI class. Each value passes through the
' formatter registered for its property name, or through the identity default. Exceptions inside
' the sections are caught, so partial text is returned instead.
Option Strict On
Option Explicit On

Imports System.Text
Imports System.Reflection
Imports System.Management
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Win32

<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class SystemInformationSummary

#Region "Private Fields"

  ''' <summary>
  ''' Assembly whose product, title, version and company head the report.
  ''' </summary>
  Private dtmMainAssembly As Assembly
  ''' <summary>
  ''' Created afresh at the start of each Retrieve. Append and AppendLine write to it, so they only
  ''' work after Retrieve has set it.
  ''' </summary>
  Private sb As StringBuilder
  ''' <summary>
  ''' Registry path under HKEY_LOCAL_MACHINE whose subkeys are enumerated for .NET versions.
  ''' </summary>
  Private Const regLocation As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP"
  ''' <summary>
  ''' Shared by all instances; maps a WMI property name to its formatter. It is filled by
  ''' AppendSystemSummary and cleared at the end of Retrieve. AddPropertyHandler uses
  ''' Dictionary.Add, so a name left over from an earlier run would throw ArgumentException.
  ''' </summary>
  Private Shared propertyResolver As Dictionary(Of String, Func(Of String, String)) = New Dictionary(Of String, Func(Of String, String))
  ''' <summary>
  ''' Matches placeholders such as &lt;Caption&gt;: letters only, case-insensitive, capturing the
  ''' name without brackets. Text outside the brackets stays as literal output.
  ''' </summary>
  Private Shared systemPropertyExpression As Regex = New Regex("<([a-z]+)>", RegexOptions.IgnoreCase)
  ''' <summary>
  ''' Shared cache holding the first WMI instance for each class name, so several report lines on
  ''' one class run one query. A class with no instances is cached as Nothing and is not queried
  ''' again.
  ''' </summary>
  Private Shared managementObjects As IDictionary(Of String, ManagementObject) = New Dictionary(Of String, ManagementObject)

#End Region


#Region "Ctor"

  Public Sub New(ByVal dtmMainAssembly As Assembly)
    Me.dtmMainAssembly = dtmMainAssembly
  End Sub

#End Region


#Region "Public Interface"

  ''' <summary>
  ''' Any exception escaping a section ends the Try early. The text built so far is still returned,
  ''' because cleanup and Return come after the Try.
  ''' </summary>
  Public Function Retrieve() As String
    sb = New StringBuilder
    Try
      AppendLine()
      AppendLine()
      AppendLine("======================================================================")

      AppendDtmInformation()

      ' VB string concatenation turns DateTime.Now into text, so its format follows the current
      ' culture.
      AppendLine("Time " & DateTime.Now)

      AppendSystemSummary()
      AppendDisplaySummary()
      AppendInstalledDotNETVersions()

      AppendLine("======================================================================")

    Catch ex As Exception

    End Try

    ' Disposing and clearing the shared caches lets the next Retrieve query WMI afresh and
    ' register its handlers again without duplicate-key errors.
    For Each cached As ManagementObject In managementObjects.Values
      If cached IsNot Nothing Then cached.Dispose()
    Next
    managementObjects.Clear()
    propertyResolver.Clear()

    Return sb.ToString
  End Function

#End Region


#Region "DTM Information"
  ''' <summary>
  ''' Appends the Dtm main application information to the summary
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub AppendDtmInformation()
    Dim infoReader As New LANTAVIA.Libraries.Core.CAssemblyInfoReader(dtmMainAssembly)
    AppendLine(String.Format("Starting {0} ({1}) version {2} by {3}.", infoReader.Product, infoReader.Title, infoReader.Version, infoReader.Company))
  End Sub

#End Region


#Region "System Summary"

  Private Sub AppendSystemSummary()
    AppendLine("======================================================================")
    AppendLine("System Summary")
    AppendLine("======================================================================")

    ' Each call writes one report line. Repeated class names reuse the object cached by
    ' GetManagementObject.
    AppendSystemProperty("Win32_OperatingSystem", "<Caption>", "OS Name")
    AppendSystemProperty("Win32_OperatingSystem", "<Version>", "OS Version")
    AppendSystemProperty("Win32_OperatingSystem", "<Manufacturer>", "OS Manufacturer")

    AppendSystemProperty("Win32_ComputerSystem", "<Manufacturer>", "System Manufacturer")
    AppendSystemProperty("Win32_ComputerSystem", "<Model>", "System Model")
    AppendSystemProperty("Win32_ComputerSystem", "<SystemType>", "System Type")

    ' Each placeholder is replaced in place. With Name=X, CurrentClockSpeed=2400, NumberOfCores=4
    ' and NumberOfLogicalProcessors=8, the line reads "Processor : X, 2400, 4 Core(s), 8 Logical
    ' Processor(s)".
    AppendSystemProperty("Win32_Processor", "<Name>, <CurrentClockSpeed>, <NumberOfCores> Core(s), <NumberOfLogicalProcessors> Logical Processor(s)", "Processor")

    ' A handler must be registered before the line that uses it, because lookup happens during
    ' replacement. The registration then applies to every later placeholder with that name until
    ' Retrieve clears the table.
    AddPropertyHandler("ReleaseDate", AddressOf DateHandler)
    AppendSystemProperty("Win32_BIOS", "<Manufacturer>, <SMBIOSBIOSVersion>, <ReleaseDate>", "Bios Version/Date")
    AppendSystemProperty("Win32_BIOS", "<SMBIOSMajorVersion>.<SMBIOSMinorVersion>", "SM Bios Version")

    AppendSystemProperty("Win32_OperatingSystem", "<WindowsDirectory>", "Windows Directory")
    AppendSystemProperty("Win32_OperatingSystem", "<SystemDirectory>", "System Directory")
    AppendSystemProperty("Win32_OperatingSystem", "<BootDevice>", "Boot Device")

    ' LocaleHandler ignores the WMI value and reports the current thread's culture name instead.
    AddPropertyHandler("Locale", AddressOf LocaleHandler)
    AppendSystemProperty("Win32_OperatingSystem", "<Locale>", "Locale")
    AddPropertyHandler("TotalPhysicalMemory", AddressOf GigaByteHandler)
    AppendSystemProperty("Win32_ComputerSystem", "<TotalPhysicalMemory>", "Total Physical Memory")

    AddPropertyHandler("FreePhysicalMemory", AddressOf MegaByteHandler)
    AppendSystemProperty("Win32_OperatingSystem", "<FreePhysicalMemory>", "Free Physical Memory")
    AddPropertyHandler("TotalVirtualMemorySize", AddressOf MegaByteHandler)
    AppendSystemProperty("Win32_OperatingSystem", "<TotalVirtualMemorySize>", "Total Virtual Memory")
    AddPropertyHandler("FreeVirtualMemory", AddressOf MegaByteHandler)
    AppendSystemProperty("Win32_OperatingSystem", "<FreeVirtualMemory>", "Free Virtual Memory")

    ' AllocatedBaseSize gets the divide-by-1024 handler, so 4096 becomes "4 GB".
    AddPropertyHandler("AllocatedBaseSize", AddressOf KiloByteHandler)
    AppendSystemProperty("Win32_PageFileUsage", "<AllocatedBaseSize>", "Page File Space")
    AppendSystemProperty("Win32_PageFileUsage", "<Name>", "Page File")
  End Sub

#End Region


#Region "Display Summary"

  Private Sub AppendDisplaySummary()
    AppendLine("======================================================================")
    AppendLine("Display Summary")
    AppendLine("======================================================================")

    ' Only the first video controller instance is read, so with several adapters the report shows
    ' one.
    AppendSystemProperty("Win32_VideoController", "<CurrentNumberOfColors>", "Color Table Entries")
    AppendSystemProperty("Win32_VideoController", "<CurrentHorizontalResolution> x <CurrentVerticalResolution> @ <CurrentRefreshRate> Hz", "Resolution")
    AppendSystemProperty("Win32_VideoController", "<CurrentBitsPerPixel>", "Bits/Pixel")
  End Sub

#End Region


#Region "DotNET Summary"

  Private Sub AppendInstalledDotNETVersions()
    AppendLine("======================================================================")
    AppendLine(".NET Summary")
    AppendLine("======================================================================")

    ' If the NDP key is missing, the section is skipped and only its header remains.
    Dim ndpKey As RegistryKey = Registry.LocalMachine.OpenSubKey(regLocation)
    If ndpKey IsNot Nothing Then
      Dim key As RegistryKey
      Dim versionKeys As String() = ndpKey.GetSubKeyNames()

      For i As Integer = 0 To versionKeys.Length - 1
        Dim versionKeyName As String = versionKeys(i)
        ' v4 and v4.0 keep their versions in Full and Client subkeys. The ?. operators print an
        ' empty value when either subkey is missing. The Full key is closed before key is reused
        ' for Client.
        If versionKeyName = "v4" OrElse versionKeyName = "v4.0" Then
          key = Registry.LocalMachine.OpenSubKey(regLocation & "\" & versionKeyName & "\Full")
          Append(versionKeyName)
          AppendLine(String.Format(" Full Version : {0}", key?.GetValue("Version")))
          key?.Close()
          key = Registry.LocalMachine.OpenSubKey(regLocation & "\" & versionKeyName & "\Client")
          Append(versionKeyName)
          AppendLine(String.Format(" Client Version : {0}", key?.GetValue("Version")))

        ElseIf versionKeyName = "CDF" Then
          ' CDF lists its subkey names joined by commas instead of reading a Version value.
          key = Registry.LocalMachine.OpenSubKey(regLocation & "\" & versionKeyName)
          Append(versionKeyName)
          Dim version As String = String.Join(",", key.GetSubKeyNames())
          AppendLine(String.Format(" Version : {0}", version))

        Else
          ' Any other subkey is read for a Version value directly on the version key.
          key = Registry.LocalMachine.OpenSubKey(regLocation & "\" & versionKeyName)
          Append(versionKeyName)
          AppendLine(String.Format(" Version : {0}", key.GetValue("Version")))
        End If
        ' Closes whichever key the branch opened last; ?. skips a key that could not be opened.
        key?.Close()

      Next
      ndpKey.Close()
    End If
  End Sub

#End Region


#Region "Helper Methods"

  Private Sub AppendSystemProperty(ByVal container As String, ByVal propertyExpression As String, ByVal label As String)
    Try
      ' Regex.Replace calls the lambda once per placeholder and substitutes its return value. The
      ' WMI value is fetched first, then formatted by the handler registered for that name or by
      ' DefaultHandler.
      Dim values As String = systemPropertyExpression.Replace(propertyExpression, Function(m) As String
                                                                                     Dim propertyName As String = m.[Result]("$1")
                                                                                     Dim propertyValue As String = GetPropertyValue(container, propertyName)
                                                                                     Dim propertyHandler As Func(Of String, String) = GetPropertyHandler(propertyName)
                                                                                     Return propertyHandler(propertyValue)
                                                                                   End Function)

      ' For example, label "SM Bios Version" with template
      ' "<SMBIOSMajorVersion>.<SMBIOSMinorVersion>" and values 2 and 7 gives "SM Bios Version :
      ' 2.7". An exception drops only this line, not the report.
      AppendLine(String.Format("{0} : {1}", label, values))
    Catch ex As Exception

    End Try
  End Sub

#End Region


#Region "Appending Methods"

  Private Sub Append(ByVal str As String)
    sb.Append(str)
  End Sub

  Private Sub AppendLine(Optional ByVal str As String = "")
    sb.AppendLine(str)
  End Sub

  Private Sub AddPropertyHandler(ByVal propertyName As String, ByVal handler As Func(Of String, String))
    ' Dictionary.Add throws ArgumentException for a name that is already registered.
    propertyResolver.Add(propertyName, handler)
  End Sub

#End Region


#Region "Property Handlers"

  Private Function DateHandler(ByVal propertyValue As String) As String
    Try
      ' Characters 0-3 are read as year, 4-5 as month, 6-7 as day, 8-9 as hour, 10-11 as minutes
      ' and 12-13 as seconds, and anything after them is ignored. The result is formatted in the
      ' current culture. A shorter string or an impossible date falls back to the raw text.
      Dim year As Integer = Integer.Parse(propertyValue.Substring(0, 4))
      Dim month As Integer = Integer.Parse(propertyValue.Substring(4, 2))
      Dim day As Integer = Integer.Parse(propertyValue.Substring(6, 2))
      Dim hour As Integer = Integer.Parse(propertyValue.Substring(8, 2))
      Dim minutes As Integer = Integer.Parse(propertyValue.Substring(10, 2))
      Dim seconds As Integer = Integer.Parse(propertyValue.Substring(12, 2))
      Dim date2 = New DateTime(year, month, day, hour, minutes, seconds)
      Return date2.ToString
    Catch ex As Exception
      Return DefaultHandler(propertyValue)
    End Try
  End Function

  Private Function KiloByteHandler(ByVal propertyValue As String) As String
    Try
      ' Divides by 1024 and rounds to two decimals with banker's rounding, so 6144 gives "6 GB".
      ' Text that cannot be parsed is returned unchanged.
      Return CStr(Math.Round(Single.Parse(propertyValue) / 1024, 2, MidpointRounding.ToEven)) & " GB"
    Catch ex As Exception
      Return DefaultHandler(propertyValue)
    End Try
  End Function

  Private Function GigaByteHandler(ByVal propertyValue As String) As String
    Try
      ' Divides by 1073741824 (1024 cubed), so 17179869184 gives "16 GB".
      Return CStr(Math.Round(Single.Parse(propertyValue) / 1073741824, 2, MidpointRounding.ToEven)) & " GB"
    Catch ex As Exception
      Return DefaultHandler(propertyValue)
    End Try
  End Function

  Private Function MegaByteHandler(ByVal propertyValue As String) As String
    Try
      ' Divides by 1048576 (1024 squared), so 8388608 gives "8 GB". Single.Parse follows the
      ' current culture, so separators in the text must match it.
      Return CStr(Math.Round(Single.Parse(propertyValue) / 1048576, 2, MidpointRounding.ToEven)) & " GB"
    Catch ex As Exception
      Return DefaultHandler(propertyValue)
    End Try
  End Function

  Private Function LocaleHandler(ByVal propertyValue As String) As String
    Try
      Return Thread.CurrentThread.CurrentCulture.NativeName
    Catch ex As Exception
      Return DefaultHandler(propertyValue)
    End Try
  End Function

  ''' <summary>
  ''' Fallback for properties without a registered handler and for failed conversions: the text is
  ''' kept as read.
  ''' </summary>
  Private Function DefaultHandler(ByVal propertyValue As String) As String
    Return propertyValue
  End Function

#End Region


#Region "WMI Helpers"

  ''' <summary>
  ''' Runs "select * from" plus the class name and keeps only the first result. Using disposes the
  ''' searcher and the result collection, while the chosen object stays cached until Retrieve
  ''' disposes it.
  ''' </summary>
  Private Function GetManagementObject(ByVal container As String) As ManagementObject
    Dim mo As ManagementObject = Nothing
    If Not managementObjects.TryGetValue(container, mo) Then
      Using searcher = New ManagementObjectSearcher("select * from " & container)
        Using results = searcher.Get()
          For Each managementObject As ManagementObject In results
            mo = managementObject
            Exit For
          Next
        End Using
      End Using

      managementObjects(container) = mo
    End If

    Return mo
  End Function

  ''' <summary>
  ''' Returns the property's text, or String.Empty when the class has no instance, or a readable
  ''' message for a Nothing value. Exceptions are turned into an error message, which then appears
  ''' in the report line.
  ''' </summary>
  Private Function GetPropertyValue(ByVal container As String, ByVal propertyName As String) As String
    Try
      Dim [object] As ManagementObject = GetManagementObject(container)
      If [object] IsNot Nothing Then
        Dim value = [object].GetPropertyValue(propertyName)
        If value IsNot Nothing Then
          Return value.ToString()
        Else
          Return String.Format("Can't read property {0} from {1}!", propertyName, container)
        End If
      Else
        Return String.Empty
      End If
    Catch ex As Exception

      Return String.Format("Error : {0}. Can't read property {1} from {2}!", ex.Message, propertyName, container)
    End Try
  End Function

  ''' <summary>
  ''' Falls back to DefaultHandler, so unregistered names such as Caption pass through unchanged.
  ''' </summary>
  Private Function GetPropertyHandler(ByVal propertyName As String) As Func(Of String, String)
    Dim handler As Func(Of String, String) = Nothing
    If Not propertyResolver.TryGetValue(propertyName, handler) Then
      handler = AddressOf DefaultHandler
    End If

    Return handler
  End Function

#End Region

End Class
