' Plain meter stand-in: this machine has no M-Bus meter. It sits on the other end of a virtual
' serial line (socat pty pair) and answers as the meters of a text file do (stubs/meters.txt):
' E5 to SND_NKE and SND_UD, an RSP_UD long frame to REQ_UD2, the new primary address, secondary
' address and manufacturer of a SND_UD applied, and the interface-type text answered.
' Usage: MeterStandIn.exe <device> <meter file>
Imports System.IO
Imports System.Text

Module MeterStandIn

    Private Class Meter
        Public Primary As Byte
        Public Secondary As String      ' 8 digits
        Public Manufacturer As String   ' 3 letters
        Public Version, Medium, Status As Byte
        Public Records As Byte()
    End Class

    Private myMeters As New List(Of Meter)
    ' Separate streams: a read-write FileStream of Mono writes its read buffer back out
    Private myLineIn, myLineOut As FileStream
    Private nAccess As Byte

    Sub Main(ByVal args() As String)
        For Each sLine As String In File.ReadAllLines(args(1))
            Dim sField() As String = sLine.Split(New Char() {" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If sField.Length >= 6 AndAlso Not sField(0).StartsWith("#") Then
                myMeters.Add(New Meter With {.Primary = CByte(sField(0)), .Secondary = sField(1), .Manufacturer = sField(2), _
                    .Version = HexByte(sField(3)), .Medium = HexByte(sField(4)), .Status = HexByte(sField(5)), _
                    .Records = sField.Skip(6).Select(AddressOf HexByte).ToArray()})
            End If
        Next
        Console.WriteLine(myMeters.Count & " meters on " & args(0))

        myLineIn = New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        myLineOut = New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
        Do
            Answer(ReadFrame())
        Loop
    End Sub

    Private Function HexByte(ByVal sHex As String) As Byte
        Return Convert.ToByte(sHex, 16)
    End Function

    Private Function ReadBytes(ByVal nCount As Integer) As Byte()
        Dim baBuffer(nCount - 1) As Byte
        For i As Integer = 0 To nCount - 1
            Dim nByte As Integer = myLineIn.ReadByte()
            If nByte < 0 Then Throw New EndOfStreamException()
            baBuffer(i) = nByte
        Next
        Return baBuffer
    End Function

    ' A short frame (10 C A CS 16), a long frame (68 L L 68 ... CS 16) or a text line
    Private Function ReadFrame() As Byte()
        Dim baStart As Byte() = ReadBytes(1)
        Select Case baStart(0)
            Case &H10
                Return baStart.Concat(ReadBytes(4)).ToArray()
            Case &H68
                Dim baHead As Byte() = baStart.Concat(ReadBytes(3)).ToArray()
                Return baHead.Concat(ReadBytes(baHead(1) + 2)).ToArray()
            Case AscW("o")
                Dim myText As New List(Of Byte)(baStart)
                Do
                    myText.Add(ReadBytes(1)(0))
                Loop Until myText(myText.Count - 1) = &HA
                Return myText.ToArray()
            Case Else
                Return baStart
        End Select
    End Function

    Private Function HexString(ByVal baBytes As IEnumerable(Of Byte)) As String
        Return String.Join(" ", baBytes.Select(Function(b) b.ToString("X2")))
    End Function

    Private Function CheckSum(ByVal baBytes As IEnumerable(Of Byte)) As Byte
        Return baBytes.Aggregate(0, Function(n, b) (n + b) And &HFF)
    End Function

    ' The secondary address as four BCD bytes, least significant first
    Private Function IdBytes(ByVal sSecondary As String) As Byte()
        Return New Byte() {HexByte(sSecondary.Substring(6, 2)), HexByte(sSecondary.Substring(4, 2)), _
            HexByte(sSecondary.Substring(2, 2)), HexByte(sSecondary.Substring(0, 2))}
    End Function

    ' Three letters in 5 bits each, low byte first
    Private Function ManufacturerBytes(ByVal sManufacturer As String) As Byte()
        Dim nCode As Integer = 0
        For Each c As Char In sManufacturer.ToUpper()
            nCode = nCode * 32 + AscW(c) - &H40
        Next
        Return New Byte() {nCode And &HFF, nCode >> 8}
    End Function

    Private Sub Answer(ByVal baFrame As Byte())
        Dim baReply As Byte() = Nothing
        Dim myMeter As Meter = Nothing
        Dim cControl, cAddress As Byte
        Dim baData As Byte() = New Byte() {}

        Console.WriteLine("RX " & HexString(baFrame))
        If baFrame(0) = AscW("o") Then
            ' Interface type: ovs(286) analyzer, ovs(287) energy meter
            Dim sText As String = Encoding.ASCII.GetString(baFrame).Trim()
            If sText = "ovs(286)" Or sText = "ovs(287)" Then
                baReply = Encoding.ASCII.GetBytes("<" & sText & ">1" & vbCrLf)
            End If
        ElseIf baFrame.Length = 5 AndAlso baFrame(3) = CheckSum(baFrame.Skip(1).Take(2)) Then
            cControl = baFrame(1)
            cAddress = baFrame(2)
        ElseIf baFrame.Length >= 9 AndAlso baFrame(baFrame.Length - 2) = CheckSum(baFrame.Skip(4).Take(baFrame.Length - 6)) Then
            cControl = baFrame(4)
            cAddress = baFrame(5)
            baData = baFrame.Skip(7).Take(baFrame.Length - 9).ToArray()
        End If

        If cAddress = &HFD And baData.Length >= 8 Then
            ' Selected by secondary address, manufacturer, version and medium; F and FF are wildcards
            Dim baId As Byte() = baData.Take(4).ToArray()
            myMeter = myMeters.FirstOrDefault(Function(m) Enumerable.Range(0, 4).All( _
                Function(i) ((baId(i) >> 4) = &HF Or (baId(i) >> 4) = (IdBytes(m.Secondary)(i) >> 4)) And _
                            ((baId(i) And &HF) = &HF Or (baId(i) And &HF) = (IdBytes(m.Secondary)(i) And &HF))) And _
                ((baData(4) = &HFF And baData(5) = &HFF) Or baData.Skip(4).Take(2).SequenceEqual(ManufacturerBytes(m.Manufacturer))) And _
                (baData(6) = &HFF Or baData(6) = m.Version) And (baData(7) = &HFF Or baData(7) = m.Medium))
            baData = baData.Skip(8).ToArray()
        ElseIf cControl <> 0 Then
            myMeter = myMeters.FirstOrDefault(Function(m) m.Primary = cAddress)
        End If

        If Not myMeter Is Nothing Then
            Select Case cControl And &HDF       ' without the FCB bit
                Case &H40                       ' SND_NKE
                    baReply = New Byte() {&HE5}
                Case &H53                       ' SND_UD
                    ApplySettings(myMeter, baData)
                    baReply = New Byte() {&HE5}
                Case &H5B                       ' REQ_UD2
                    baReply = LongFrame(myMeter)
            End Select
        End If

        If baReply Is Nothing Then
            Console.WriteLine("   no answer")
        Else
            Console.WriteLine("TX " & HexString(baReply))
            myLineOut.Write(baReply, 0, baReply.Length)
            myLineOut.Flush()
        End If
    End Sub

    ' RSP_UD: 68 L L 68 08 A 72, the fixed header, the records, checksum, 16
    Private Function LongFrame(ByVal myMeter As Meter) As Byte()
        Dim myBody As New List(Of Byte) From {&H8, myMeter.Primary, &H72}
        nAccess = (nAccess + 1) And &HFF
        myBody.AddRange(IdBytes(myMeter.Secondary))
        myBody.AddRange(ManufacturerBytes(myMeter.Manufacturer))
        myBody.AddRange(New Byte() {myMeter.Version, myMeter.Medium, nAccess, myMeter.Status, 0, 0})
        myBody.AddRange(myMeter.Records)
        Return New Byte() {&H68, myBody.Count, myBody.Count, &H68}.Concat(myBody) _
            .Concat(New Byte() {CheckSum(myBody), &H16}).ToArray()
    End Function

    ' Walks the data records of a SND_UD: VIF 7A sets the primary address, VIF 79 the secondary
    ' address and, with eight data bytes, the manufacturer too
    Private Sub ApplySettings(ByVal myMeter As Meter, ByVal baData As Byte())
        Dim nLength() As Integer = {0, 1, 2, 3, 4, 4, 6, 8, 0, 1, 2, 3, 4, 0, 6, 0}
        Dim i As Integer = 0

        While i + 1 < baData.Length AndAlso (baData(i) And &HF) <> &HF
            Dim nDataLength As Integer = nLength(baData(i) And &HF)
            While (baData(i) And &H80) <> 0 And i + 2 < baData.Length     ' DIF and DIFEs
                i += 1
            End While
            Dim cVif As Byte = baData(i + 1) And &H7F
            i += 1
            While (baData(i) And &H80) <> 0 And i + 1 < baData.Length     ' VIF and VIFEs
                i += 1
            End While
            Dim baValue As Byte() = baData.Skip(i + 1).Take(nDataLength).ToArray()
            i += 1 + nDataLength

            If cVif = &H7A And baValue.Length = 1 Then
                myMeter.Primary = baValue(0)
                Console.WriteLine("   primary address " & myMeter.Primary)
            ElseIf cVif = &H79 And baValue.Length >= 4 Then
                myMeter.Secondary = HexString(baValue.Take(4).Reverse()).Replace(" ", "")
                Console.WriteLine("   secondary address " & myMeter.Secondary)
                If baValue.Length = 8 Then
                    Dim nCode As Integer = baValue(4) Or (CInt(baValue(5)) << 8)
                    myMeter.Manufacturer = ChrW((nCode >> 10) + &H40) & ChrW(((nCode >> 5) And &H1F) + &H40) & ChrW((nCode And &H1F) + &H40)
                    Console.WriteLine("   manufacturer " & myMeter.Manufacturer)
                End If
            End If
        End While
    End Sub

End Module
