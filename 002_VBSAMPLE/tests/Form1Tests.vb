Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports LanUnit
Imports Xunit

' The tests open forms on one display: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 end to end through its controls and checks the label text it produces or the error
''' box it opens. RunTest starts a LanUnitServer on a free port, hands that port to ClickTest and
''' stops the server even when the click throws. Tests that open dialogs read Application.OpenForms,
''' and parallel runs are turned off at assembly level.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Runs Form1's Test job, with "0x5A" as its Parameter, against a stand-in unit that
    ''' answers the given product code, and returns what the label shows.
    ''' </summary>
    Private Shared Function RunTest(ByVal productCode As String) As String
        ' Port 0 asks the system for any free port, so the real port is read from unit.Port only
        ' after Start.
        Dim unit As New LanUnitServer(0, productCode)
        unit.Start()
        Try
            Return ClickTest(unit.Port.ToString())
        Finally
            unit.Stop()
        End Try
    End Function

    ''' <summary>
    ''' Opens Form1, types 127.0.0.1, the port and "0x5A", clicks Test and returns the label.
    ''' </summary>
    Private Shared Function ClickTest(ByVal port As String) As String
        Dim form As New Form1()
        Try
            form.Show()
            form.Controls("IPPC").Text = "127.0.0.1"
            form.Controls("PORTPC").Text = port
            form.Controls("WVAL").Text = "0x5A"
            CType(form.Controls("BTNPC"), Button).PerformClick()
            Return form.Controls("Label").Text
        Finally
            ' Close runs even when a control lookup fails, so a failed test leaves no Form1 open
            ' for the next one.
            form.Close()
        End Try
    End Function

    <Fact>
    Public Sub TestWritesThenReadsAnIns8Unit()
        ' Product code 0001 takes the write-then-read branch, so the read reports the same 0x5A
        ' that was written.
        Assert.Equal("Product-type: TLAN-INS8/8" & vbCrLf &
                     """write 0x5A"" : OK" & vbCrLf & vbCrLf &
                     """read"" : 0x5A" & vbCrLf, RunTest("0001"))
    End Sub

    ''' <summary>
    ''' Each row pairs a product code with the whole label text: 0002 only reads, 0003 only writes,
    ''' and 0004 matches no branch.
    ''' </summary>
    <Theory>
    <InlineData("0002", "Product-type: TLAN-INS16I" & vbCrLf & """read"" : 0x00" & vbCrLf)>
    <InlineData("0003", "Product-type: TLAN-INS16O" & vbCrLf & """write 0x5A"" : OK" & vbCrLf & vbCrLf)>
    <InlineData("0004", "Unknown device" & vbCrLf)>
    Public Sub TestTakesTheBranchOfTheProductCode(ByVal productCode As String, ByVal shown As String)
        Assert.Equal(shown, RunTest(productCode))
    End Sub

    <Fact>
    Public Sub TestShowsAnErrorForAPortThatIsNotANumber()
        Dim caption As String = Nothing
        ' A Windows Forms timer ticks on the UI thread, so it still fires while the error box is
        ' up after a non-numeric port; it records the caption of the first window that is not a
        ' Form1 and closes it, letting ClickTest return.
        Dim closer As New System.Windows.Forms.Timer() With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms
                                        If TypeOf box IsNot Form1 Then
                                            caption = box.Text
                                            box.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        closer.Start()
        ClickTest("port")
        closer.Dispose()
        Assert.Equal("error", caption)
    End Sub

    <Fact>
    Public Sub TestEndsWhenTheUnitClosesBeforeItsPrompt()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' This unit sends only ">", waits for up to 16 bytes and then closes the connection.
        Dim unit As New Thread(Sub()
                                   Using socket As Socket = listener.AcceptSocket()
                                       socket.Send(Encoding.ASCII.GetBytes(">"))
                                       socket.Receive(New Byte(15) {})
                                   End Using
                               End Sub)
        unit.Start()
        Dim shown As String = Nothing
        ' The click runs on a background STA thread, so a hang makes Join fail after ten seconds
        ' instead of stalling the test run.
        Dim test As New Thread(Sub() shown = ClickTest(CType(listener.LocalEndpoint, IPEndPoint).Port.ToString()))
        test.IsBackground = True
        test.SetApartmentState(ApartmentState.STA)
        test.Start()
        Assert.True(test.Join(10000))
        listener.Stop()
        Assert.Equal("", shown)
    End Sub

End Class
