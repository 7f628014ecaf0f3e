' Stand-in for WMI (System.Management), whose Mono build throws NotImplementedException.
' It answers the two queries frmSettings makes from this machine's Linux files:
' Win32_Processor.ProcessorId from /proc/cpuinfo, Win32_BaseBoard.SerialNumber from /sys/class/dmi/id
' (board_serial, else product_uuid), else /etc/machine-id.
Imports System.IO

Namespace System.Management

    Public Class ManagementObject
        Private ReadOnly m_htValues As New Hashtable(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(sName As String, value As String)
            m_htValues(sName) = value
        End Sub

        ''' <summary>
        ''' An unknown name gives Nothing in this stub, whereas WMI throws a ManagementException.
        ''' Each object here carries only the one property it was built with.
        ''' </summary>
        Default Public ReadOnly Property Item(sName As String) As Object
            Get
                Return m_htValues(sName)
            End Get
        End Property
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        ' The CPUID leaf 1 EDX feature bits in /proc/cpuinfo's flag names, bit 0 first.
        Private Shared ReadOnly s_EdxFlags As String() = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep",
            "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"}

        Private ReadOnly m_sClass As String

        Public Sub New(sQuery As String)
            m_sClass = sQuery.Substring(sQuery.ToUpperInvariant.LastIndexOf(" FROM ") + 6).Trim
        End Sub

        ''' <summary>
        ''' This stub returns a List rather than a ManagementObjectCollection. Any class other than
        ''' these two yields no objects, while WMI would query that class.
        ''' </summary>
        Public Function [Get]() As List(Of ManagementObject)
            Dim lst As New List(Of ManagementObject)
            If m_sClass.Equals("Win32_Processor", StringComparison.OrdinalIgnoreCase) Then
                ' One object per physical processor, as WMI gives, with its id as WMI writes it:
                ' CPUID leaf 1 EDX then EAX, 16 hex digits.
                Dim htSeen As New Hashtable
                For Each sBlock As String In File.ReadAllText("/proc/cpuinfo").Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim htCpu As New Hashtable
                    For Each sLine As String In sBlock.Split(ChrW(10))
                        Dim i As Integer = sLine.IndexOf(":"c)
                        If i > 0 Then htCpu(sLine.Substring(0, i).Trim) = sLine.Substring(i + 1).Trim
                    Next
                    Dim sSocket As String = If(htCpu("physical id"), "0")
                    If htCpu.ContainsKey("processor") AndAlso Not htSeen.ContainsKey(sSocket) Then
                        htSeen(sSocket) = True
                        lst.Add(New ManagementObject("ProcessorId", ProcessorId(htCpu)))
                    End If
                Next
            ElseIf m_sClass.Equals("Win32_BaseBoard", StringComparison.OrdinalIgnoreCase) Then
                Dim sSerial As String = ""
                For Each sPath As String In {"/sys/class/dmi/id/board_serial", "/sys/class/dmi/id/product_uuid", "/etc/machine-id"}
                    Try
                        sSerial = File.ReadAllText(sPath).Trim
                    Catch ex As Exception
                    End Try
                    If sSerial <> "" Then Exit For
                Next
                lst.Add(New ManagementObject("SerialNumber", sSerial))
            End If
            Return lst
        End Function

        Private Shared Function ProcessorId(htCpu As Hashtable) As String
            Dim lstFlags As New List(Of String)(CStr(If(htCpu("flags"), "")).Split(" "c))
            Dim edx As UInteger = 0
            For i As Integer = 0 To 31
                If s_EdxFlags(i) <> "" AndAlso lstFlags.Contains(s_EdxFlags(i)) Then edx = edx Or (1UI << i)
            Next
            Dim family As UInteger = CUInt(htCpu("cpu family")), model As UInteger = CUInt(htCpu("model"))
            Dim eax As UInteger = CUInt(htCpu("stepping")) Or ((model And &HFUI) << 4) Or ((model >> 4) << 16)
            If family > 15 Then
                eax = eax Or (15UI << 8) Or ((family - 15UI) << 20)
            Else
                eax = eax Or (family << 8)
            End If
            Return edx.ToString("X8") & eax.ToString("X8")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
