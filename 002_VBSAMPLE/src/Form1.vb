' Runs one TCP exchange with a networked unit when the button is clicked, and shows the results in
' the form's label. The click handler checks the address and port boxes and connects within a
' 3-second limit. It then follows a prompt-based dialogue: wait for the ">" prompt, send "pcode",
' and choose write and/or read commands from the code found in the reply. SockRecv reads the text
' up to the prompt for every step. Whenever it returns False, the caller closes the socket and
' stops, and commands go out as US-ASCII lines ended by CR LF.
Imports System.Text
Imports System.Net
Imports System.Net.Sockets

Public Class Form1

    Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment, so the entry point is marked STAThread
    ''' before it runs the form's message loop.
    ''' </summary>
    <STAThread()> _
    Shared Sub Main()
        Application.Run(New Form1())
    End Sub

    Private Sub BTNPC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNPC.Click
        Dim ipAddress As System.Net.IPAddress
        Dim portNumber As Integer
        Dim ipep As System.Net.IPEndPoint
        Dim recvstr, sendstr As String
        Dim soc As System.Net.Sockets.Socket
        Dim ret As Integer

        '初期化
        Label.Text = ""

        Try
            'IPアドレスの設定（TextBoxに書き込まれた文字を読み込んで設定を行う）
            ipAddress = System.Net.IPAddress.Parse(IPPC.Text)
        Catch ane As System.ArgumentNullException
            MsgBox("ipString is Nothing.", MsgBoxStyle.OkOnly, "error")
            Return
        Catch fe As System.FormatException
            MsgBox("ipString is not a valid IP address.", MsgBoxStyle.OkOnly, "error")
            Return
        End Try

        'ポート番号の設定（TextBoxに書き込まれた文字を読み込んで設定を行う）
        ' A port that is not a number, or too large for an Integer, takes -1 so that the check
        ' below shows the error.
        Try
            portNumber = CInt(PORTPC.Text)
        Catch ice As System.InvalidCastException
            portNumber = -1
        Catch oe As System.OverflowException
            portNumber = -1
        End Try
        ' Only 0 to 65535 inclusive gets through, so "70000" parses but is rejected here, and
        ' "abc" arrives as -1 from the block above.
        If portNumber < 0 Or portNumber > 65535 Then
            MsgBox("PortNumberString is not a valid port number.", MsgBoxStyle.OkOnly, "error")
            Return
        End If

        'ソケットの作成
        soc = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

        '受信と送信のタイムアウトを3[sec]設定  
        soc.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 3000)
        soc.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 3000)

        'IPEndPointの作成
        ipep = New System.Net.IPEndPoint(ipAddress, portNumber)

        'ノンブロッキングモードの設定
        soc.Blocking = False

        'サーバーに接続
        Try
            ' With Blocking False, Connect returns before the handshake finishes and normally
            ' throws a SocketException meaning the connection is still in progress, so the outcome
            ' is judged by Poll below rather than by this call.
            soc.Connect(ipep)
        Catch e3 As SocketException
            'リターンコードの取得
            ret = e3.ErrorCode
        End Try

        ' Poll takes microseconds, so 3 * 1000 * 1000 is 3 seconds, and the socket turns writable
        ' once the connection is established.
        If Not (soc.Poll(3 * 1000 * 1000, SelectMode.SelectWrite)) Then
            'タイムアウト 3[sec]
            MsgBox("Timeout - Socket.Connect()", MsgBoxStyle.OkOnly, "error")
            'ソケットを閉じる
            soc.Close()
            Return
        End If

        'ブロッキングモードの設定
        soc.Blocking = True

        '応答を表示
        recvstr = ""
        ' The unit's first ">" prompt must arrive before any command is sent, and recvstr is
        ' reused to hold each later reply.
        If (SockRecv(soc, recvstr) = False) Then
            'ソケットを閉じる
            soc.Close()
            MsgBox("" + Chr(34) + " > " + Chr(34) + " was not received.", MsgBoxStyle.OkOnly, "error")
            Return
        End If

        '送信 pcodeコマンドを送信
        sendstr = "pcode" + ControlChars.CrLf
        soc.Send(Encoding.GetEncoding("US-ASCII").GetBytes(sendstr))

        '応答を表示
        If (SockRecv(soc, recvstr) = False) Then
            'ソケットを閉じる
            soc.Close()
            Return
        End If

        'pcodeによってデバイスを判別し，別々の動作をする
        If recvstr.IndexOf("0001") <> -1 Then
            '「Product-type: TLAN-INS8/8」を表示
            Label.Text = Label.Text + "Product-type: TLAN-INS8/8" + ControlChars.CrLf

            '送信 write コマンドを送信
            sendstr = "write " + WVAL.Text + ControlChars.CrLf
            soc.Send(Encoding.GetEncoding("US-ASCII").GetBytes(sendstr))

            '応答を表示
            If (SockRecv(soc, recvstr) = False) Then
                'ソケットを閉じる
                soc.Close()
                Return
            End If
            Label.Text = Label.Text + "" + Chr(34) + "write " + WVAL.Text + Chr(34) + " : "
            Label.Text = Label.Text + recvstr + ControlChars.CrLf

            '「"read" :」を表示
            Label.Text = Label.Text + Chr(34) + "read" + Chr(34) + " : "

            '送信 read コマンドを送信
            sendstr = "read" + ControlChars.CrLf
            soc.Send(Encoding.GetEncoding("US-ASCII").GetBytes(sendstr))

            '応答を表示
            If (SockRecv(soc, recvstr) = False) Then
                'ソケットを閉じる
                soc.Close()
                Return
            End If
            Label.Text = Label.Text + recvstr
        ElseIf recvstr.IndexOf("0002") <> -1 Then
            '「Product-type: TLAN-INS16I」を表示
            Label.Text = Label.Text + "Product-type: TLAN-INS16I" + ControlChars.CrLf

            '「"read" :」を表示
            Label.Text = Label.Text + Chr(34) + "read" + Chr(34) + " : "

            '送信 read コマンドを送信
            sendstr = "read" + ControlChars.CrLf
            soc.Send(Encoding.GetEncoding("US-ASCII").GetBytes(sendstr))

            '応答を表示
            If (SockRecv(soc, recvstr) = False) Then
                'ソケットを閉じる
                soc.Close()
                Return
            End If
            Label.Text = Label.Text + recvstr
        ElseIf recvstr.IndexOf("0003") <> -1 Then
            '「Product-type: TLAN-INS16O」を表示
            Label.Text = Label.Text + "Product-type: TLAN-INS16O" + ControlChars.CrLf

            '送信 write コマンドを送信
            sendstr = "write " + WVAL.Text + ControlChars.CrLf
            soc.Send(Encoding.GetEncoding("US-ASCII").GetBytes(sendstr))

            '応答を表示
            If (SockRecv(soc, recvstr) = False) Then
                'ソケットを閉じる
                soc.Close()
                Return
            End If
            Label.Text = Label.Text + "" + Chr(34) + "write " + WVAL.Text + Chr(34) + " : "
            Label.Text = Label.Text + recvstr + ControlChars.CrLf
        Else
            '「Unknown device」を表示
            Label.Text = Label.Text + "Unknown device" + ControlChars.CrLf
        End If

        'ソケットを閉じる
        soc.Close()

    End Sub

    ''' <summary>
    ''' Collects the reply one Receive at a time until a "&gt;" shows up, then returns the text with
    ''' the prompt removed. rcvdata(1024) gives 1025 bytes, because VB array bounds name the top
    ''' index.
    ''' </summary>
    Private Function SockRecv(ByRef sock As System.Net.Sockets.Socket, ByRef recvstr As String) As Boolean
        Dim rcvdata(1024) As Byte
        Dim rcvcount As Integer

        recvstr = ""

        ' GetString below decodes only the bytes received (Receive returns their count), so the
        ' rest of the buffer never reaches recvstr.
        Do
            '受信バッファのクリア
            System.Array.Clear(rcvdata, 0, rcvdata.Length)

            '応答を受信
            Try
                rcvcount = sock.Receive(rcvdata)
            Catch exc As SocketException
                ' Any SocketException, including the one raised when the 3-second receive timeout
                ' runs out, is reported as a timeout.
                MsgBox("Timeout - Socket.Receive()", MsgBoxStyle.OkOnly, "error")
                Return False
            End Try

            ' Zero bytes means the unit closed the connection: no ">" can come any more.
            If rcvcount = 0 Then
                Return False
            End If

            '受信バッファからの文字列の読み込み
            recvstr = recvstr + System.Text.Encoding.GetEncoding("US-ASCII").GetString(rcvdata, 0, rcvcount)

            ' The prompt can arrive split across reads, so the check runs on the text gathered so
            ' far. For example, "1234" CR LF then ">" gives "1234" CR LF ">", which the Replace
            ' below turns into "1234" CR LF. Every ">" in the reply is dropped, not only the
            ' prompt.
            If recvstr.IndexOf(">") <> -1 Then
                Exit Do
            End If

        Loop

        '">"の消去
        recvstr = recvstr.Replace(">", "")
        Return True
    End Function
End Class
