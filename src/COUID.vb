' Reads machine identifiers through WMI, such as the first processor's ID and the baseboard serial
' number, and stores values in INI-style files through the INIDatei profile-string calls. Main
' reads the processor ID, shows it in a message box and writes it under section "CPUid", key
' "Value". The module also declares WMI searchers for BIOS, baseboard, processor and video
' controller data, and a helper that formats byte counts with binary units.
Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices


Module COUID

    Dim devices As ManagementObjectCollection
    Dim deviceIndex As Integer = 0
    Dim deviceCount As Integer = 0

    Dim ObjectQuery0 As System.Management.ObjectQuery = New System.Management.ObjectQuery( _
                "SELECT * FROM Win32_BIOS")
    Dim ObjectSearcher0 As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher( _
                ObjectQuery0)

    Dim ObjectQuery1 As System.Management.ObjectQuery = New System.Management.ObjectQuery( _
                "SELECT * FROM Win32_BaseBoard")
    Dim ObjectSearcher1 As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher( _
                ObjectQuery1)

    Dim ObjectQuery2 As System.Management.ObjectQuery = New System.Management.ObjectQuery( _
               "SELECT * FROM Win32_Processor")
    Dim ObjectSearcher2 As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher( _
                ObjectQuery2)

    Dim ObjectQuery3 As System.Management.ObjectQuery = New System.Management.ObjectQuery( _
                "SELECT * FROM Win32_VideoController")
    Dim ObjectSearcher3 As System.Management.ManagementObjectSearcher = New System.Management.ManagementObjectSearcher( _
                ObjectQuery3)

    ''' <summary>
    ''' Divides by 1024 until the value drops below 1024, rounding to two decimals each step. For
    ''' example, 1536 gives CLng(150)/100 = 1.5 and returns "1.5 KB", and 1500 gives
    ''' CLng(146.48)/100 = 1.46 KB.
    ''' </summary>
    Public Function ToFuzzyByteString(ByVal bytes As Long) As String

        Dim unit As Double = bytes
        Dim labels() As String = {"{0} bytes", "{0} KB", "{0} MB", _
                                  "{0} GB", "{0} TB", "{0} PB", "{0} EB"}
        Dim i As Integer = 0
        Do While i < labels.Length AndAlso unit >= 1024
            unit = CLng(100 * unit / 1024) / 100
            i += 1
        Loop

        Return String.Format(labels(i), unit)
    End Function

    Private Function GetHardwareID() As String
        Dim hardwareID As String = ""

        Try
            ' Hardware-ID abrufen
            Dim searcher As New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
            ' If there are several baseboard instances, the last serial number read wins.
            For Each obj As ManagementObject In searcher.Get()

                hardwareID = obj("SerialNumber").ToString().Trim()
            Next
        Catch ex As Exception
            ' A missing SerialNumber also ends up here, because ToString on Nothing throws. The
            ' function then returns whatever was read before the error, which is often the empty
            ' string.
            MessageBox.Show("Fehler beim Abrufen der Hardware-ID: " & ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return hardwareID
    End Function


    Public Function GetCPUID() As String

        Dim Result As String = String.Empty
        Dim processorClass As New ManagementClass("win32_processor")

        Dim mo As ManagementObject
        Dim processors As ManagementObjectCollection

        processors = processorClass.GetInstances


        For Each mo In processors
            ' A null ProcessorId value gives an empty result.
            Result = Convert.ToString(mo.Properties("processorID").Value)

            ' Only the first processor instance is used. With no instances, the empty string is
            ' returned.
            Exit For
        Next

        Return Result

    End Function

    ''' <summary>
    ''' Uses a 1024-character buffer. Longer values are capped at what fits, and strDefault is used
    ''' when the key is absent.
    ''' </summary>
    Public Function INI_ReadValueFromFile _
            (ByVal strSection As String,
                ByVal strKey As String,
                ByVal strDefault As String,
                ByVal strFile As String) As String

        'Return value
        Dim strLen As Integer

        'Holds the return value
        Dim returnValue As String

        'Make some space
        returnValue = Space(1024)

        'Get the value
        strLen = INIDatei.GetPrivateProfileString(strSection, strKey, strDefault,
                     returnValue, returnValue.Length, strFile)

        'Return the read value
        Return returnValue.Substring(0, strLen)
    End Function

    'Writes a value to an INI file
    Public Function INI_WriteValueToFile(ByVal strSection As String,
                                             ByVal strKey As String,
                                             ByVal strValue As String,
                                             ByVal strFile As String) As Boolean

        ' The API returns zero on failure, so True means the write succeeded.
        Return (INIDatei.WritePrivateProfileString(strSection, strKey, strValue, strFile) <> 0)

    End Function

    Public Sub Main()

        Dim Result As String = String.Empty
        Dim processorClass As New ManagementClass("win32_processor")
        Dim mo As ManagementObject
        Dim processors As ManagementObjectCollection = processorClass.GetInstances
        ' Uses the same first-processor logic as GetCPUID.
        For Each mo In processors
            Result = Convert.ToString(mo.Properties("processorID").Value)
            Exit For
        Next
        MsgBox(Result, vbInformation, "CPU ID")
        ' The path is relative, so it resolves against the current working directory. The success
        ' result is not checked.
        INIDatei.WritePrivateProfileString("CPUid", "Value", Result, "app.cache\Database\CPUid.db")

    End Sub

End Module
