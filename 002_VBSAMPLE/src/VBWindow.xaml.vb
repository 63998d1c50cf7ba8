' Runs a connection and command panel on a TurtleCommandSynchroniser. The Connect button creates
' the synchroniser, attaches handlers for its four events and starts the connection. The button
' caption doubles as the connection state: "Connect", "Connecting..." or "Close", and the event
' handlers update it. Command buttons send newline-terminated text only while the caption reads
' "Close". Replies arrive with the command text they answer and go to a label chosen by that
' command's prefix.
Option Strict On
Imports TurtleLib

Partial Public Class VBWindow
    ''' <summary>
    ''' Holds one synchroniser per connection attempt, and is Nothing after a close or before any
    ''' connect.
    ''' </summary>
    Private _tcs As TurtleCommandSynchroniser

    Private Sub btnConnect_Click(sender As Object, e As RoutedEventArgs)

        If (CType(btnConnect.Content, String) = "Connect") Then

            Dim port As Integer
            ' A port that is not a number is ignored, and the caption stays "Connect".
            If (Not (Integer.TryParse(tbPort.Text, port))) Then Exit Sub
            _tcs = New TurtleCommandSynchroniser()

            ' Handlers are attached before Connect is called, so events raised while connecting
            ' reach them.
            AddHandler _tcs.SocketMessageRaised, AddressOf tsock_SocketMessageRaised
            AddHandler _tcs.SocketConnected, AddressOf tsock_SocketConnected
            AddHandler _tcs.SocketClosed, AddressOf tsock_SocketClosed
            AddHandler _tcs.ResponseArrived, AddressOf tsc_ResponseArrived


            _tcs.Connect(tbHostName.Text, port)

            btnConnect.Content = "Connecting..."

        ElseIf (CType(btnConnect.Content, String) = "Close" OrElse CType(btnConnect.Content, String) = "Connecting...") Then

            ' The caption is not reset here. Only the SocketClosed handler sets it back to
            ' "Connect".
            If (_tcs IsNot Nothing) Then
                _tcs.Close()
                _tcs = Nothing
            End If

        End If
    End Sub

    Private Sub btnProductCode_Click(sender As Object, e As RoutedEventArgs)
        ' A caption of "Close" is the only connected check the send buttons make.
        If (Not (CType(btnConnect.Content, String) = "Close")) Then Exit Sub
        If (_tcs IsNot Nothing) Then
            _tcs.Send("pcode" & vbLf)
        End If
    End Sub

    Private Sub btnInfo_Click(sender As Object, e As RoutedEventArgs)
        If (Not (CType(btnConnect.Content, String) = "Close")) Then Exit Sub
        If (_tcs IsNot Nothing) Then
            _tcs.Send("info" & vbLf)
        End If
    End Sub

    Private Sub btnRead_Click(sender As Object, e As RoutedEventArgs)
        If (Not (CType(btnConnect.Content, String) = "Close")) Then Exit Sub
        If (_tcs IsNot Nothing) Then
            _tcs.Send("read" & vbLf)
        End If
    End Sub

    Private Sub btnWrite_Click(sender As Object, e As RoutedEventArgs)
        If (Not (CType(btnConnect.Content, String) = "Close")) Then Exit Sub
        If (_tcs IsNot Nothing) Then
            ' The box text is appended after a space, so "5" sends "write 5" plus a line feed.
            _tcs.Send("write " & tbWrite.Text & vbLf)
        End If
    End Sub

    Private Sub Window_Unloaded(sender As Object, e As RoutedEventArgs)
        If (_tcs IsNot Nothing) Then
            _tcs.Close()
            _tcs = Nothing
        End If
    End Sub


    Private Sub tsock_SocketConnected()
        btnConnect.Content = "Close"
    End Sub
    Private Sub tsock_SocketClosed()
        btnConnect.Content = "Connect"
    End Sub
    Private Sub tsock_SocketMessageRaised(ByVal message As String)
        ' The newest message is placed at the top of the log.
        tbSocketMessage.Text = message & Environment.NewLine & tbSocketMessage.Text
    End Sub


    Private Sub tsc_ResponseArrived(ByVal cmd As String, ByVal res As String)
        ' Matching is by prefix, so the command "write 5" is routed to the "write" branch.
        If (cmd.StartsWith("pcode")) Then
            ' Only the start of the reply is compared, and anything unmatched shows the error
            ' text.
            If (res.StartsWith("0001")) Then
                labProductCode.Content = "0001: TLAN-INS8/8"
            ElseIf (res.StartsWith("0002")) Then
                labProductCode.Content = "0002: TLAN-INS16I"
            ElseIf (res.StartsWith("0003")) Then
                labProductCode.Content = "0003: TLAN-INS16O"
            ElseIf (res.StartsWith("0004")) Then
                labProductCode.Content = "0004: TLAN-08VMA"
            ElseIf (res.StartsWith("0005")) Then
                labProductCode.Content = "0005: TLAN-08VMD"
            ElseIf (res.StartsWith("0006")) Then
                labProductCode.Content = "0006: TLAN-RL"
            Else
                labProductCode.Content = "Error or Unknown Device"
            End If
        ElseIf (cmd.StartsWith("info")) Then
            labInfo.Content = res
        ElseIf (cmd.StartsWith("read")) Then
            labRead.Content = res
        ElseIf (cmd.StartsWith("write")) Then
            labWrite.Content = res
        End If
    End Sub

End Class
