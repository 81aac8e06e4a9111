' Stand-in for the outside serial-port class Rs232, which is not part of this project: only the
' members MBusProtocol calls. It opens the device file COM<Port> in the working directory (a serial
' device, or a link to one such as a socat pty), sets the line with stty and reads and writes it.
Imports System.Diagnostics
Imports System.IO

Public Class Rs232

    Public Enum DataParity
        Parity_None
        Parity_Even
    End Enum

    Public Enum DataStopBit
        StopBit_1
    End Enum

    <Flags()> Public Enum PurgeBuffers
        TxClear = 4
        RXClear = 8
    End Enum

    Public Port As Integer
    Public BaudRate As Integer
    Public DataBit As Integer
    Public StopBit As DataStopBit
    Public Parity As DataParity
    ' Milliseconds to wait for the first byte of a reply
    Public Timeout As Integer
    ' Modem lines: a pseudo-terminal has none, so they are only kept
    Public Dtr As Boolean
    Public Rts As Boolean
    ' Bytes of the last Read
    Public InputStream As Byte()

    ' Separate streams: a read-write FileStream of Mono writes its read buffer back out
    Private mDeviceIn, mDeviceOut As FileStream

    Public Sub Open()
        Dim sDevice As String = "COM" & Port

        ' "min 0 time 1": a read returns after a tenth of a second without a byte
        If Stty(sDevice & " " & BaudRate & " cs" & DataBit & " -cstopb raw -echo min 0 time 1") <> 0 Then
            Throw New IOException("Cannot set the line of " & sDevice)
        End If
        ' A pseudo-terminal carries no parity bit and refuses the setting; a serial device takes it
        Stty(sDevice & IIf(Parity = DataParity.Parity_Even, " parenb -parodd", " -parenb"))
        mDeviceIn = New FileStream(sDevice, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        mDeviceOut = New FileStream(sDevice, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
    End Sub

    Private Function Stty(ByVal sSettings As String) As Integer
        Dim myStty As Process = Process.Start(New ProcessStartInfo("stty", "-F " & sSettings) _
            With {.UseShellExecute = False, .RedirectStandardError = True})
        myStty.WaitForExit()
        Return myStty.ExitCode
    End Function

    Public Sub Close()
        mDeviceIn.Close()
        mDeviceOut.Close()
    End Sub

    Public Sub Write(ByVal baBuffer As Byte())
        mDeviceOut.Write(baBuffer, 0, baBuffer.Length)
        mDeviceOut.Flush()
    End Sub

    ' Waits at most Timeout ms for a reply and reads until the line goes quiet; returns the count
    Public Function Read(ByVal nBytes As Integer) As Integer
        Dim baBuffer(nBytes - 1) As Byte
        Dim nRead, nGot As Integer
        Dim dEnd As Date = Now.AddMilliseconds(Timeout)

        Do
            nGot = mDeviceIn.Read(baBuffer, nRead, nBytes - nRead)
            nRead += nGot
        Loop While nRead < nBytes And (nGot > 0 Or (nRead = 0 And Now < dEnd))

        ReDim Preserve baBuffer(nRead - 1)
        InputStream = baBuffer
        Return nRead
    End Function

    Public Sub PurgeBuffer(ByVal nMode As PurgeBuffers)
        Dim baBuffer(255) As Byte
        ' Writes are not buffered, so only unread input is dropped
        If (nMode And PurgeBuffers.RXClear) <> 0 Then
            While mDeviceIn.Read(baBuffer, 0, baBuffer.Length) > 0
            End While
        End If
    End Sub

End Class
