' Reads LMS licensing settings from a Licensing subkey under a caller-supplied path in
' HKEY_LOCAL_MACHINE, using the 32-bit registry view. GetUseLMS reads the UseLMSLicensing value as
' an integer flag, and GetLicenseServer returns the raw LmsLicenseServers text. Both open the key
' read-only and turn any exception into a default result, False or an empty string, so callers
' cannot tell a missing key from a read error.
Option Strict On
Option Explicit On

Imports Microsoft.Win32

Namespace SharedMethods
Public Class ConfiguratorLogic
    ''' <summary>
    ''' Gets from the Registry whether LMS licensing is used.
    ''' </summary>
    ''' <param name="regKey">The Configuration Registry Key of the current PEP Configuration.</param>
    Public Shared Function GetUseLMS(regKey As String) As Boolean
        Dim UseLMS As Boolean = False

        Try
            '--LicensingKey: "[...]\PCSystems\Console\V6\x32R76XX\Licensing"
            Dim LicensingKey As String = regKey
            LicensingKey &= "\\Licensing"

            ' Registry32 selects the 32-bit view, so on 64-bit Windows the read goes to the
            ' WOW64-redirected branch.
            Dim licKey = RegistryKey.OpenBaseKey(
                            hKey:=RegistryHive.LocalMachine,
                            view:=RegistryView.Registry32).OpenSubKey(
                                   name:=LicensingKey,
                                   writable:=False)
            Trace.WriteLine($"GetUseLMS - Key : {licKey?.Name}")

            If licKey IsNot Nothing Then
                ' A missing value makes GetValue return Nothing and ToString throw, and the Catch
                ' then yields False.
                Dim useLMSLic As String = licKey.GetValue("UseLMSLicensing").ToString
                Trace.WriteLine($"GetUseLMS - UseLMSLicensing : {useLMSLic}")

                Dim ibUseLMSLic As Integer = 0
                ' Convert.ToBoolean maps any nonzero integer to True: "1" gives True and "0" gives
                ' False, while non-numeric text fails TryParse and keeps False.
                If Integer.TryParse(useLMSLic, ibUseLMSLic) Then
                    UseLMS = Convert.ToBoolean(ibUseLMSLic)
                    Trace.WriteLine($"GetUseLMS - Returns : {UseLMS}")
                End If
            End If

        Catch
            UseLMS = False
        End Try

        Return UseLMS
    End Function

    ''' <summary>
    ''' Gets the LicenseServer from Registry.
    ''' </summary>
    ''' <param name="regKey">The Configuration Registry Key of the current PEP Configuration.</param>
    Public Shared Function GetLicenseServer(regKey As String) As String
        Dim imLis As String = String.Empty

        '--LicensingKey: "[...]\PCSystems\Console\V6\x32R76XX\Licensing"
        Dim LicensingKey As String = regKey.ToString
        LicensingKey &= "\\Licensing"
        Try
            Dim licKey = RegistryKey.OpenBaseKey(hKey:=RegistryHive.LocalMachine, view:=RegistryView.Registry32).OpenSubKey(name:=LicensingKey, writable:=False)
            If licKey IsNot Nothing Then
                ' A missing value ends in the Catch and returns an empty string, as in GetUseLMS;
                ' the text is neither split nor validated.
                imLis = licKey.GetValue("LmsLicenseServers").ToString
            End If
        Catch
            imLis = String.Empty
        End Try
        Return imLis
    End Function
End Class
End Namespace
