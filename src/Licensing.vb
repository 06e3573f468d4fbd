Imports System.Management
Imports System.Security.Cryptography
Imports System.Text

' The licence key of this PC is derived from its BIOS serial number and processor id
Module Licensing

    ' Uppercase hex MD5 digest of the text (32 characters)
    Public Function GenerateHash(text As String) As String
        Using md As MD5 = MD5.Create()
            Return BitConverter.ToString(md.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "")
        End Using
    End Function

    ' The request code of this PC, shown by dlgLicense and hashed by FrmMain_Load; the vendor makes
    ' the key from it
    Public Function RequestCode() As String
        Return Mid(String.Format("{0:X}", SystemSerialNumber().GetHashCode()), 5, 4) + "-" + Mid(String.Format("{0:X}", CpuId().GetHashCode()), 5, 4)
    End Function

    Public Function SystemSerialNumber() As String
        Return WmiValue("Win32_BIOS", "SerialNumber")
    End Function

    Public Function CpuId() As String
        Return WmiValue("Win32_Processor", "ProcessorId")
    End Function

    ' First value of a WMI property; "" where WMI can't answer, so the program still starts
    Private Function WmiValue(wmiClass As String, prop As String) As String
        Try
            Using searcher As New ManagementObjectSearcher("SELECT " & prop & " FROM " & wmiClass)
                For Each mo As ManagementObject In searcher.Get()
                    If mo(prop) IsNot Nothing Then Return mo(prop).ToString().Trim()
                Next
            End Using
        Catch ex As Exception
        End Try
        Return ""
    End Function

End Module
