' Stand-in for the framework's System.Management, whose WMI queries Mono leaves unimplemented
' (Get() throws NotImplementedException). It answers Win32_Battery from the Linux kernel's
' power-supply class: each folder under /sys/class/power_supply, or under the folder that the
' environment variable POWER_SUPPLY_DIR names, whose type file reads Battery is one instance.

Imports System.Collections.Generic
Imports System.IO

Namespace Global.System.Management

    Public Class ManagementObjectSearcher
        Private ReadOnly className As String

        Public Sub New(ByVal queryString As String)
            className = queryString.Substring(queryString.ToUpperInvariant().LastIndexOf(" FROM ") + 6).Trim()
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            If Not className.Equals("Win32_Battery", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Only Win32_Battery is answered here, not " & className)
            End If
            Dim folder As String = Environment.GetEnvironmentVariable("POWER_SUPPLY_DIR")
            If String.IsNullOrEmpty(folder) Then folder = "/sys/class/power_supply"
            Dim batteries As New List(Of ManagementObject)
            If Directory.Exists(folder) Then
                For Each supply As String In Directory.GetDirectories(folder)
                    If ManagementObject.ReadFile(supply, "type") = "Battery" Then batteries.Add(New ManagementObject(supply))
                Next
            End If
            Return batteries
        End Function
    End Class

    ''' <summary>One battery. A property whose file is missing reads as Nothing, as WMI's null does.</summary>
    Public Class ManagementObject
        Private ReadOnly folder As String

        Friend Sub New(ByVal folder As String)
            Me.folder = folder
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Select Case propertyName
                    Case "EstimatedChargeRemaining"
                        Dim capacity As String = ReadFile(folder, "capacity")
                        If capacity Is Nothing Then Return Nothing
                        Return CUShort(capacity)
                    Case "BatteryStatus"
                        Dim status As String = ReadFile(folder, "status")
                        If status Is Nothing Then Return Nothing
                        ' Windows' codes: 1 discharging, 2 on mains, 3 fully charged, 6 charging.
                        Select Case status
                            Case "Discharging" : Return CUShort(1)
                            Case "Charging" : Return CUShort(6)
                            Case "Full" : Return CUShort(3)
                            Case Else : Return CUShort(2)
                        End Select
                End Select
                Throw New ArgumentException("Not found: " & propertyName)
            End Get
        End Property

        Friend Shared Function ReadFile(ByVal folder As String, ByVal name As String) As String
            Dim path As String = IO.Path.Combine(folder, name)
            If Not File.Exists(path) Then Return Nothing
            Return File.ReadAllText(path).Trim()
        End Function
    End Class

End Namespace
