Imports System.IO
Imports System.Threading.Tasks
Imports Xunit

' MBusProtocol as Form1 uses it: COM1 leads to the meter stand-in, COM2 to replies made here
<Collection("Bus")>
Public Class MBusProtocolTests

    ''' <summary>
    ''' xUnit hands in the shared BusFixture because the class belongs to the "Bus" collection.
    ''' Tests in one collection never run in parallel, so only one test uses the ports at a time.
    ''' </summary>
    Public Sub New(ByVal myFixture As BusFixture)
    End Sub

    Private Shared Function NewMBus(ByVal nPort As Integer) As SocketServer.MBusProtocol
        Return New SocketServer.MBusProtocol() With {.Language = "en-US", .COMPort = nPort, .COMBaudRate = "9600"}
    End Function

    ' An RSP_UD with the records given; nChecksumError is added to its checksum
    Private Shared Function Reply(ByVal cAddress As Byte, ByVal cCI As Byte, ByVal baRecords As Byte(), Optional ByVal nChecksumError As Integer = 0) As Byte()
        ' The C field &H8, the address and the CI are followed by the 12-byte fixed header. Its
        ' ident bytes 78 56 34 12 are BCD, least significant byte first, so they read as 12345678.
        Dim myBody As New List(Of Byte) From {&H8, cAddress, cCI, &H78, &H56, &H34, &H12, &H43, &H4, 1, 2, 1, 0, 0, 0}
        myBody.AddRange(baRecords)
        ' This builds a long frame: &H68, L, L, &H68, the body, the checksum and &H16. With the
        ' four-byte status record, L is 15 + 4 = 19. The checksum is the body's byte sum And &HFF,
        ' so nChecksumError = 1 makes it exactly one too high.
        Return New Byte() {&H68, myBody.Count, myBody.Count, &H68}.Concat(myBody) _
            .Concat(New Byte() {(myBody.Sum(Function(b) CInt(b)) + nChecksumError) And &HFF, &H16}).ToArray()
    End Function

    ' Answers the next short frame that comes to test-port with the reply
    Private Shared Function AnswerOnTestPort(ByVal baReply As Byte()) As Task
        ' The port is opened once for reading and once for writing, with ReadWrite sharing so both
        ' handles can be open together.
        Return Task.Run(Sub()
                            Using myIn As New FileStream("test-port", FileMode.Open, FileAccess.Read, FileShare.ReadWrite), _
                                  myOut As New FileStream("test-port", FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                                ' A VB bound of 4 gives five bytes, the length of a short frame
                                ' (10, C, A, CS, 16). Read may return fewer, so the loop keeps
                                ' reading until all five arrive.
                                Dim baRequest(4) As Byte
                                Dim nRead As Integer = 0
                                While nRead < 5
                                    nRead += myIn.Read(baRequest, nRead, 5 - nRead)
                                End While
                                myOut.Write(baReply, 0, baReply.Length)
                            End Using
                        End Sub)
    End Function

    <Fact>
    Public Sub REQ_UD2GivesTheMetersHeaderAndValues()
        Dim myMBus As SocketServer.MBusProtocol = NewMBus(0)
        Assert.True(myMBus.REQ_UD2(1))
        Assert.Equal("ABC", myMBus.GetManufacturer())
        Assert.Equal("12345678", myMBus.GetSecondaryAddress())
        Assert.Equal("1P Analyzer default", myMBus.CounterTypeName)
        Assert.Equal(9, myMBus.RecordCount)
        Assert.Equal({"12.345", "1.234", "1.000", "230.500", "5.000", "0.95", "50.000", "1", "0"}, _
            Enumerable.Range(0, 9).Select(Function(i) myMBus.GetValue(i)))
        ' The dump puts one CR-separated line starting with "DIF" per record, so the count matches
        ' RecordCount.
        Assert.Equal(9, myMBus.DumpVarDBlockArray().Split(Chr(13)).Count(Function(r) r.StartsWith("DIF")))
    End Sub

    <Fact>
    Public Sub SND_NKEToAnAbsentAddressFailsWithNoAnswer()
        Dim myMBus As SocketServer.MBusProtocol = NewMBus(0)
        ' No device answers at address 7 on port 0.
        Assert.False(myMBus.SND_NKE(7))
        Assert.Equal(CStr(SocketServer.MBusProtocol.ErrCodes.NO_ANSWER), myMBus.ReadError)
        Assert.Equal("No answer from the counter", myMBus.ReadErrorMessage)
    End Sub

    <Fact>
    Public Sub BadRepliesAreRejected()
        ' This is one status record, in the same shape as the last record of the decoding test,
        ' with the value 0. The cases break the checksum, the address (8 instead of the requested
        ' 9), the CI (&H71 instead of &H72), and the data field (DIF &H8).
        Dim baStatus As Byte() = {1, &HFF, 4, 0}
        For Each myCase As Tuple(Of Byte(), SocketServer.MBusProtocol.ErrCodes) In { _
                Tuple.Create(Reply(9, &H72, baStatus, 1), SocketServer.MBusProtocol.ErrCodes.DATA_LINK_CHECKSUM), _
                Tuple.Create(Reply(8, &H72, baStatus), SocketServer.MBusProtocol.ErrCodes.DATA_LINK), _
                Tuple.Create(Reply(9, &H71, baStatus), SocketServer.MBusProtocol.ErrCodes.MBUS_DEVICE_ERROR), _
                Tuple.Create(Reply(9, &H72, {&H8, &H3, 0}), SocketServer.MBusProtocol.ErrCodes.DATA_TYPE_NOT_SUPPORTED)}
            Dim myMBus As SocketServer.MBusProtocol = NewMBus(1)
            ' The answering task starts before REQ_UD2, so the reply is ready for the request.
            Dim myAnswer As Task = AnswerOnTestPort(myCase.Item1)
            Assert.False(myMBus.REQ_UD2(9))
            ' Waiting lets the task close both handles, and surfaces its exceptions, before the
            ' next case opens test-port again.
            myAnswer.Wait()
            Assert.Equal(CStr(myCase.Item2), myMBus.ReadError)
        Next
    End Sub

    <Fact>
    Public Sub ValuesAreDecodedByTheirDataType()
        Dim myMBus As SocketServer.MBusProtocol = NewMBus(1)
        myMBus.SetProfile(SocketServer.MBusProtocol.CounterTypes._1P_T2)
        ' 8-bit signed, 32-bit all ones, a type F date, then tariff and status, which stay unsigned
        Dim myAnswer As Task = AnswerOnTestPort(Reply(9, &H72, {1, &HFF, 1, &HF6, 4, 3, &HFF, &HFF, &HFF, &HFF, 4, &H6D, 30, 12, &HEF, &H26, 1, &HFF, 3, &HFE, 1, &HFF, 4, &H21}))
        Assert.True(myMBus.REQ_UD2(9))
        myAnswer.Wait()
        ' &HF6 read as signed 8-bit is -10, which gives "-0.01".
        Assert.Equal({"-0.01", "0.000", "15/06/2023 12:30", "254", "33"}, Enumerable.Range(0, 5).Select(Function(i) myMBus.GetValue(i)))
        ' Variable length: its length byte, then bytes 49 and 50; the records after it keep their place
        myAnswer = AnswerOnTestPort(Reply(9, &H72, {1, &HFF, 1, &HF6, &HD, &H78, 2, 49, 50, 4, &H6D, 30, 12, &HEF, &H26, 1, &HFF, 3, &HFE, 1, &HFF, 4, &H21}))
        Assert.True(myMBus.REQ_UD2(9))
        myAnswer.Wait()
        ' The range starts at 1 because record 0 is the unchanged 8-bit value. Record 1 is the
        ' variable-length one, and the records after it keep indexes 2 to 4.
        Assert.Equal({"4950", "15/06/2023 12:30", "254", "33"}, Enumerable.Range(1, 4).Select(Function(i) myMBus.GetValue(i)))
    End Sub

End Class

Public Class UserMessagesTests

    <Fact>
    Public Sub TextsFollowTheLanguage()
        For Each myCase As String() In {({"it-IT", "Contatori", "Alias già presente."}), _
                                        ({"de-DE", "Zähler", "Dieser Alias ist bereits vorhanden."}), _
                                        ({"en-GB", "Counters", "This alias is already present."})}
            ' Language must be set before SetLabels, because tabCounters is filled from it.
            Dim myMsg As New SocketServer.UserMessages() With {.Language = myCase(0)}
            myMsg.SetLabels()
            Assert.Equal(myCase(1), myMsg.tabCounters)
            ' In each language, message 12 is the already-present alias text.
            Assert.Equal(myCase(2), myMsg.GetString(12))
        Next
    End Sub

End Class
