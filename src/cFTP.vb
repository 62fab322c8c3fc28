' Implements a small FTP client over a control connection and a passive-mode data connection, both
' built on TcpClient. The constructors open the control connection and read the greeting. IdVerify
' must then log in with USER/PASS before the command and transfer methods get useful replies. Each
' listing or file transfer first calls cmdPasv2Port to open a fresh data connection, sends its
' command on the control stream, moves the data, and then reads the closing reply. Every control
' reply is appended to mFTPResponse, and that shared text is parsed for the passive port and the
' upload reply. Failures are reported through ErrorOccured rather than thrown.
Imports System
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.IO


''' <summary>
''' All operations are synchronous on the calling thread; several loops call Application.DoEvents so
''' a forms message loop keeps running during long reads or writes.
''' </summary>
Public Class cFTP

#Region "Property Defindings"
    ''' <summary>
    ''' Set only by BuildConnection, from the resolved address; Nothing when the parameterless
    ''' constructor is used.
    ''' </summary>
    Public ReadOnly Property ServerAddress() As System.Net.IPAddress
        Get
            Return mServerAddr
        End Get
    End Property
    Public ReadOnly Property FTPPort() As Integer
        Get
            Return mFTPPort
        End Get
    End Property
    ''' <summary>
    ''' True only between a successful greeting in BuildConnection and Close; every public command
    ''' method checks it before touching the streams.
    ''' </summary>
    Public ReadOnly Property Connected() As Boolean
        Get
            Return mConnected
        End Get
    End Property
    ''' <summary>
    ''' Read-and-reset: returns every reply collected since the last read and then clears the
    ''' buffer, so two consecutive reads return the text only once.
    ''' </summary>
    Public ReadOnly Property FTPResponse() As String
        Get
            Dim tmpStr As String
            tmpStr = mFTPResponse
            mFTPResponse = ""
            Return tmpStr
        End Get
    End Property
#End Region

#Region "Event declaration"
    ''' <summary>
    ''' Raised by GetResponse with the raw reply text, which may contain several CRLF-terminated
    ''' lines.
    ''' </summary>
    Public Event ServerReplied(ByVal ServerReply As String)
    ''' <summary>
    ''' Raised with each outgoing command line, including its trailing CRLF.
    ''' </summary>
    Public Event ServerCalled(ByVal CallMsg As String)
    ''' <summary>
    ''' ErrorCode carries an EC value; ErrMessage is either fixed text or the full exception text.
    ''' </summary>
    Public Event ErrorOccured(ByVal ErrorCode As Integer, ByVal ErrMessage As String)
    ''' <summary>
    ''' Raised during downloads with the running byte count and the expected total, where a total of
    ''' 0 means the length is unknown.
    ''' </summary>
    Public Event Transferring(ByVal intTransferred As Integer, ByVal intTotalFile As Integer)
#End Region

    Public Delegate Sub DnsCallback(ByVal ar As IAsyncResult)

    'Error handle codes
    Public Enum EC
        NoError = 0
        ''' <summary>
        ''' Codes 1 to 9 are raised from catch blocks with the exception text; codes from 30 up are
        ''' raised for rejected input, unexpected reply codes or a negative length.
        ''' </summary>
        BuildConnectionFailed = 1
        ConnectionClosingFailed = 2
        DirListFailed = 3
        ProttectedChannelFailed = 4
        DownloadFailed = 5
        UploadFailed = 6
        FTPCommandFailed = 7
        FTPGetFileFailed = 8
        FTPPutFileFailed = 9
        InvalidEntry = 30
        ServerImproper = 31
        ServerRejectedUser = 32
        ServerRejectedPass = 33
        ServerDeniedDirList = 34
        InvalidFileLength = 35
        DownUpLoadFailure = 36
        UnknownError = 9999
    End Enum

#Region "Private variable declaration"
    ''' <summary>
    ''' Control connection; created with the object, so connecting it is the only setup
    ''' BuildConnection needs.
    ''' </summary>
    Private mTCPClient As New TcpClient
    Private mNetStream As NetworkStream
    ''' <summary>
    ''' Scratch buffer shared by every read and write on both connections, so it is reallocated or
    ''' overwritten before each use.
    ''' </summary>
    Private mBytes As Byte()
    Private intBytesRec As Long

    ''' <summary>
    ''' Data connection and its stream are replaced by each cmdPasv2Port call and closed after each
    ''' transfer, so a data channel serves exactly one LIST, RETR or STOR.
    ''' </summary>
    Private mDataStream As NetworkStream
    Private mTCPData As New TcpClient

    Private mServerAddr As IPAddress
    Private mFTPPort As Integer = 21
    Private mConnected As Boolean = False
    ''' <summary>
    ''' Accumulates all control replies until FTPResponse is read; cmdPasv2Port and FtpPutFile
    ''' search it with LastIndexOf so that the newest reply wins.
    ''' </summary>
    Private mFTPResponse As String
#End Region

#Region "Initialization"
    ''' <summary>
    ''' Connection failures do not throw out of the constructor; they arrive as ErrorOccured events,
    ''' and Connected stays False.
    ''' </summary>
    Public Sub New(ByVal ServerAddr As IPAddress, ByVal FtpPort As Integer)
        MyBase.New()
        BuildConnection(ServerAddr, FtpPort)
    End Sub

    Public Sub New(ByVal ServerAddr As String, ByVal FtpPort As Integer)
        MyBase.New()

        Try
            ' Dns.Resolve may return several addresses; only the first one is tried.
            BuildConnection(Dns.Resolve(ServerAddr).AddressList(0), FtpPort)
        Catch e As Exception
            MsgBox(e.ToString)
            Me.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sends QUIT only if a connection exists, so calling it on an unconnected object does nothing.
    ''' </summary>
    Protected Sub Dispose()
        If mConnected Then
            Close()
        End If

    End Sub

    ''' <summary>
    ''' Ports outside 1 to 65535 are rejected before any socket is opened, leaving ServerAddress and
    ''' FTPPort unchanged.
    ''' </summary>
    Private Sub BuildConnection(ByVal ServerAddr As IPAddress, ByVal FtpPort As Integer)
        If FtpPort <= 0 Or FtpPort > 65535 Then
            RaiseEvent ErrorOccured(EC.InvalidEntry, "Port number must be between 1 and 65535!")
        Else
            mServerAddr = ServerAddr
            mFTPPort = FtpPort

            Try
                mTCPClient.Connect(ServerAddr, FtpPort)
                mNetStream = mTCPClient.GetStream
                Dim Reply As String
                Reply = GetResponse()
                ' A greeting starting "220 " is complete; "220-" starts a multi-line greeting, so
                ' one more read is made to collect its remaining lines.
                If Not Reply.Substring(0, 4) = "220 " Then
                    If Reply.Substring(0, 3) = "220" Then
                        GetResponse()
                    Else
                        RaiseEvent ErrorOccured(EC.ServerImproper, "Serever replied improperly during connection!")
                    End If
                End If
                ' Reached after the greeting is read, including when ServerImproper was raised;
                ' only an exception skips it.
                mConnected = True
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.BuildConnectionFailed, e.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' QUIT and its reply are best effort: the Finally block closes the socket and clears Connected
    ''' even if the write or read throws.
    ''' </summary>
    Public Sub Close()
        If mConnected Then
            mBytes = Nothing
            Try
                mBytes = System.Text.Encoding.ASCII.GetBytes("QUIT" + vbCrLf)
                mNetStream.Write(mBytes, 0, mBytes.Length)
                GetResponse()
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.ConnectionClosingFailed, e.ToString)
            Finally
                mTCPClient.Close()
                mConnected = False
            End Try
        End If
    End Sub
#End Region

#Region "Utilities"
    ''' <summary>
    ''' Used to keep user text from adding a second command line; Nothing counts as having no line
    ''' break.
    ''' </summary>
    Private Shared Function HasLineBreak(ByVal s As String) As Boolean
        Return s IsNot Nothing AndAlso (s.Contains(vbCr) OrElse s.Contains(vbLf))
    End Function

    ''' <summary>
    ''' Reads until the stream reports no buffered data, so a reply split across packets that arrive
    ''' later may be returned in a following call.
    ''' </summary>
    Private Function GetResponse() As String
        Dim ts As String
        Do
            ' ReDim with ReceiveBufferSize gives one element more than that size, and Read is
            ' limited to ReceiveBufferSize bytes.
            ReDim mBytes(mTCPClient.ReceiveBufferSize)
            intBytesRec = mNetStream.Read(mBytes, 0, mTCPClient.ReceiveBufferSize)
            ts = ts + System.Text.Encoding.ASCII.GetString(mBytes, 0, intBytesRec)
        Loop While mNetStream.DataAvailable

        ' ts starts as Nothing; string concatenation turns it into text, so the Length check is
        ' valid after at least one read.
        If ts.Length > 0 Then
            RaiseEvent ServerReplied(ts)
        End If
        ' The reply is both returned and added to the shared buffer that the passive-port and
        ' upload parsing read.
        mFTPResponse = mFTPResponse & ts
        Return ts
    End Function
#End Region

#Region "IdVerfication"
    ''' <summary>
    ''' Login sequence: USER must get "331 ", then PASS must get "230 "; any other reply raises an
    ''' error and closes the connection.
    ''' </summary>
    Public Sub IdVerify(ByVal strID As String, ByVal strPW As String)
        If mConnected Then
            Dim Reply As String
            ' An empty user name falls back to anonymous; the password is sent as given.
            If strID.Length = 0 Then
                strID = "anonymous"
            End If
            ' Checked before USER is sent, so input with CR or LF sends nothing at all.
            If HasLineBreak(strID) OrElse HasLineBreak(strPW) Then
                RaiseEvent ErrorOccured(EC.InvalidEntry, "User name and password must not contain line breaks!")
                Exit Sub
            End If

            Reply = "USER " + strID + vbCrLf
            RaiseEvent ServerCalled(Reply)
            mBytes = System.Text.Encoding.ASCII.GetBytes(Reply)
            mNetStream.Write(mBytes, 0, mBytes.Length)
            Reply = GetResponse()
            ' Only a "331 " reply is accepted after USER. A server that answers USER with 230 is
            ' reported as a rejected user. A rejected login closes the connection, so the command
            ' and transfer methods send nothing more.
            If Not Reply.Substring(0, 4) = "331 " Then
                RaiseEvent ErrorOccured(EC.ServerRejectedUser, "Server rejected user " + strID + "!")
                Close()
                Exit Sub
            End If

            Reply = "PASS " + strPW + vbCrLf
            RaiseEvent ServerCalled(Reply)
            mBytes = System.Text.Encoding.ASCII.GetBytes(Reply)
            mNetStream.Write(mBytes, 0, mBytes.Length)
            Reply = GetResponse()
            If Not Reply.Substring(0, 4) = "230 " Then
                RaiseEvent ErrorOccured(EC.ServerRejectedPass, "Incorrect password! Server rejected password...")
                Close()
                Exit Sub
            End If
            ' Lets queued messages run, then collects any further lines the server sent after 230
            ' so they are not mistaken for the next command's reply.
            Application.DoEvents()
            If mNetStream.DataAvailable Then
                GetResponse()
            End If
        End If
    End Sub
#End Region

#Region "DirList"
    ''' <summary>
    ''' The default ".." is not sent as a path; it selects "LIST -aL" for the current directory.
    ''' Returns Nothing when not connected.
    ''' </summary>
    Public Function DirList(Optional ByVal cDirectory As String = "..") As String
        Dim ts As String, strList As String
        Dim intNewDataPort As Integer
        Dim msoList As New MemoryStream
        If mConnected Then
            Try
                If HasLineBreak(cDirectory) Then
                    Throw New ArgumentException("Directory name must not contain line breaks.", "cDirectory")
                End If
                intNewDataPort = cmdPasv2Port()
                If cDirectory = ".." Then
                    ts = "LIST -aL" + vbCrLf
                Else
                    ts = "LIST " + cDirectory + vbCrLf
                End If
                RaiseEvent ServerCalled(ts)
                mBytes = System.Text.Encoding.ASCII.GetBytes(ts)
                mNetStream.Write(mBytes, 0, mBytes.Length)
                ' The preliminary reply (expected "150 ") is read before the data channel is
                ' drained, and the closing reply after it.
                ts = GetResponse()
                ' Reads until the data stream has no buffered bytes; GetInfo closes the data
                ' connection afterwards.
                msoList = GetInfo(intNewDataPort)
                strList = System.Text.Encoding.ASCII.GetString(msoList.ToArray, 0, msoList.Length)
                GetResponse()
                ' The listing is still returned when the reply code is wrong; the event only
                ' reports it.
                If Not ts.Substring(0, 4) = "150 " Then
                    RaiseEvent ErrorOccured(EC.ServerDeniedDirList, "Server denied DirListCommand!")
                End If
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.DirListFailed, e.ToString)
            End Try
        End If
        Return strList
    End Function
#End Region

#Region "Port data channel creations and functional dependencies --> worked with the site"
    '------------------------------------------------------------
    ' Some sites use the PASV command instead of PORT especially
    ' for datachannel creation.
    '-------------------------------------------------------------
    Public Function cmdPasv2Port() As Integer
        'Purpose: create a new Data channel and return the  port #
        'Comments: function is for port-granting via PASV
        '------------------------------------------------------------
        Dim ts As String, intCommaPos As Integer, intClosingPos As Integer, intNewPort As Integer
        ' Returns 0 when not connected or when parsing or connecting fails, since intNewPort keeps
        ' its default value.
        If mConnected Then
            'clear bytes
            mBytes = Nothing
            ts = "PASV" + vbCrLf
            RaiseEvent ServerCalled(ts)
            mBytes = System.Text.Encoding.ASCII.GetBytes(ts)
            Try
                mNetStream.Write(mBytes, 0, mBytes.Length)
                ts = GetResponse()
                ' A first reply other than "227 " is taken as a leftover line, and one more reply
                ' is read so the 227 text lands in mFTPResponse.
                If Not ts.Substring(0, 4) = "227 " Then
                    GetResponse()
                    'This situation might be difficult to deal with. Hence I simply discard
                    'the 227 ... response to make the data channel work
                End If
                ' Parses the whole accumulated buffer rather than ts, so the last
                ' "(h1,h2,h3,h4,p1,p2)" group in it is used.
                ts = mFTPResponse
                'Commas here
                intCommaPos = ts.LastIndexOf(",")
                intClosingPos = ts.LastIndexOf(")")
                ' Low byte: the digits between the last comma and ")". Example:
                ' "(10,0,0,5,19,137)" gives 137; the string converts implicitly to Integer.
                intNewPort = ts.Substring(intCommaPos + 1, (intClosingPos - intCommaPos - 1))
                ' Cuts the text before the last comma but drops the first character, so every
                ' index in ts is now one less than in the original reply.
                ts = ts.Substring(1, intCommaPos - 1)
                intClosingPos = intCommaPos
                intCommaPos = ts.LastIndexOf(",")
                ' High byte: the -2 in the length makes up for the one-character shift. With the
                ' same example, 19 * 256 + 137 = 5001.
                intNewPort = CInt(ts.Substring(intCommaPos + 1, (intClosingPos - intCommaPos - 2))) * 256 + intNewPort
                ' Connects to the control connection's address, not to the host numbers in the
                ' reply, which are skipped.
                mTCPData = New TcpClient(mServerAddr.ToString, intNewPort)
                mTCPData.ReceiveBufferSize = 16384
                mDataStream = mTCPData.GetStream
            Catch e As Exception
                MsgBox(e.Message, , "BibI")
            End Try
        End If
        Return intNewPort
    End Function

    ''' <summary>
    ''' With BytesWillRec 0, reading stops as soon as no bytes are buffered; with a positive length
    ''' it continues until that count is reached or Read returns 0. intDataPort is not read.
    ''' </summary>
    Private Function OtherPortGet(ByVal intDataPort As Integer, Optional ByVal BytesWillRec As Long = 0) As MemoryStream
        Dim intTemp As Long
        Dim msdin As New MemoryStream

        ' A negative length raises InvalidFileLength without touching the data stream, and the
        ' function returns Nothing.
        If BytesWillRec >= 0 Then
            Try
                ReDim mBytes(mTCPData.ReceiveBufferSize)
                intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                msdin.Write(mBytes, 0, intBytesRec)
                intTemp = intBytesRec
                RaiseEvent Transferring(intTemp, BytesWillRec)
                ' Example: BytesWillRec 0 and a first Read of 16384 bytes with more already
                ' buffered keeps looping; if the next packet is still in transit, the loop ends
                ' early.
                If BytesWillRec = 0 Then
                    While mDataStream.DataAvailable
                        ReDim mBytes(mTCPData.ReceiveBufferSize)
                        intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                        msdin.Write(mBytes, 0, intBytesRec)
                        intTemp = intTemp + intBytesRec
                        RaiseEvent Transferring(intTemp, BytesWillRec)
                        Microsoft.VisualBasic.Beep()
                        Application.DoEvents()
                    End While
                Else
                    ' With a known length, reading goes on until at least that many bytes have
                    ' arrived, or until the server closes the data connection.
                    While intTemp < BytesWillRec And intBytesRec > 0
                        ReDim mBytes(mTCPData.ReceiveBufferSize)
                        intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                        msdin.Write(mBytes, 0, intBytesRec)
                        intTemp = intTemp + intBytesRec
                        RaiseEvent Transferring(intTemp, BytesWillRec)
                    End While
                End If

                OtherPortGet = msdin
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.DownloadFailed, e.ToString)
            Finally
                ' Closing in Finally ends the data connection whether or not the read succeeded,
                ' so the next transfer needs a new cmdPasv2Port.
                mTCPData.Close()
            End Try
        Else
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid file length!")
        End If
    End Function

    ''' <summary>
    ''' Copies the file in 16384-byte steps into msdOut and writes msdOut to the data stream after
    ''' each step.
    ''' </summary>
    Private Function OtherPortPut1(ByVal intDataPort As Integer, ByVal strFN As String, Optional ByVal BytesWillRec As Long = 0) As MemoryStream
        Dim intTemp As Long, intStep As Integer
        Dim msdOut As New MemoryStream, fsO As FileStream

        If BytesWillRec >= 0 Then
            Try
                ' The buffer is FileLen+1 bytes long, so the loop bound mBytes.Length covers one
                ' byte more than the file.
                ReDim mBytes(FileLen(strFN))
                fsO = System.IO.File.OpenRead(strFN)
                intBytesRec = fsO.Read(mBytes, 0, FileLen(strFN))  'Cannot write the whole file at one time --> crashed
                intStep = 16384 ' Write 16kB a time
                While intTemp < mBytes.Length
                    If mBytes.Length - intTemp < 16384 Then
                        intStep = mBytes.Length - intTemp
                    End If
                    msdOut.Write(mBytes, intTemp, intStep)
                    msdOut.WriteTo(mDataStream)
                    intTemp = intTemp + intStep
                    Application.DoEvents()
                End While
                mDataStream.Close()
                OtherPortPut1 = msdOut
                mTCPData.Close()
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.UploadFailed, e.ToString)
            End Try
        Else
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid declared file length!")
        End If
    End Function

    ''' <summary>
    ''' Reads the whole file into memory, sends it in one write, and then closes the data connection
    ''' so the server sees the end of the upload.
    ''' </summary>
    Private Function OtherPortPut(ByVal intDataPort As Integer, ByVal strFN As String, Optional ByVal BytesWillRec As Long = 0) As MemoryStream
        Dim msdOut As New MemoryStream, fsO As FileStream

        If BytesWillRec >= 0 Then
            Try
                ' ReDim to FileLen gives FileLen+1 elements; a 10-byte file yields an 11-byte
                ' buffer.
                ReDim mBytes(FileLen(strFN))
                fsO = System.IO.File.OpenRead(strFN)
                intBytesRec = fsO.Read(mBytes, 0, FileLen(strFN))
                ' Writing Length-1 bytes therefore sends exactly the 10 file bytes and leaves out
                ' the extra slot.
                msdOut.Write(mBytes, 0, mBytes.Length - 1)
                msdOut.WriteTo(mDataStream)
                mDataStream.Close()
                OtherPortPut = msdOut

                mTCPData.Close()
                fsO.Close()
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.UploadFailed, e.ToString)
            End Try
            ' Disposes the file stream on the error path too, where the Close inside the Try was
            ' skipped.
            If fsO IsNot Nothing Then
                fsO.Dispose()
            End If
        Else
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid declared file length!")
        End If
    End Function
#End Region

#Region "Common ftp commands"
    ''' <summary>
    ''' Sends one command line and returns the raw reply; returns Nothing when not connected or when
    ''' an exception is raised.
    ''' </summary>
    Public Function FtpCommand(ByVal strCommand As String) As String
        Dim Reply As String
        If mConnected Then
            Try
                If HasLineBreak(strCommand) Then
                    Throw New ArgumentException("Command must not contain line breaks.", "strCommand")
                End If
                mBytes = Nothing
                RaiseEvent ServerCalled(strCommand + vbCrLf)
                mBytes = System.Text.Encoding.ASCII.GetBytes(strCommand + vbCrLf)
                mNetStream.Write(mBytes, 0, mBytes.Length)
                ' All reply lines that are buffered arrive together, so the returned text can hold
                ' more than one reply.
                Reply = GetResponse()
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.FTPCommandFailed, e.ToString)
            End Try
        End If

        Return Reply
    End Function

    ''' <summary>
    ''' Download order: TYPE I, PASV, RETR, data read, disk write, then the closing reply. intSize 0
    ''' reads until no data is buffered. Returns Nothing when not connected or on error.
    ''' </summary>
    Public Function FtpGetFile(ByVal strFile As String, ByVal strDest As String, ByVal intSize As Long) As MemoryStream
        Dim Reply As String, bBytes() As Byte, intPort As Integer
        Dim MsdT As New MemoryStream

        If mConnected Then
            Try
                'Begin transfer
                If HasLineBreak(strFile) Then
                    Throw New ArgumentException("File name must not contain line breaks.", "strFile")
                End If
                ' Binary mode keeps the bytes unchanged; the reply goes only to mFTPResponse and
                ' is not checked.
                FtpCommand("TYPE I")
                intPort = cmdPasv2Port()
                ' FtpCommand reads the preliminary reply here, so the GetResponse after the
                ' transfer receives the closing reply.
                FtpCommand("RETR " + strFile)

                'Main transfer
                MsdT = OtherPortGet(intPort, intSize)

                'Write into disk
                bBytes = MsdT.ToArray
                ' Overwrites strDest; a download that stopped early is still written.
                System.IO.File.WriteAllBytes(strDest, bBytes)

                FtpGetFile = MsdT
                ' The return value is set before this check, so a non-226 reply raises an event
                ' but the stream is still returned.
                Reply = GetResponse()
                If Not Reply.Substring(0, 4) = "226 " Then
                    RaiseEvent ErrorOccured(EC.DownUpLoadFailure, "Transfer failure!")
                End If
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.FTPGetFileFailed, e.ToString)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Upload order mirrors FtpGetFile: TYPE I, PASV, STOR, data write, then the closing reply.
    ''' strFile is the local path and strDest the remote name.
    ''' </summary>
    Public Function FtpPutFile(ByVal strFile As String, ByVal strDest As String, ByVal intSize As Long) As MemoryStream
        Dim strReply As String, intPort As Integer
        Dim intPos0 As Integer, intPos1 As Integer
        Dim MsdO As New MemoryStream

        If mConnected Then
            Try
                If HasLineBreak(strDest) Then
                    Throw New ArgumentException("File name must not contain line breaks.", "strDest")
                End If
                strReply = FtpCommand("TYPE I")
                intPort = cmdPasv2Port()
                strReply = FtpCommand("STOR " + strDest)
                'Extract file name
                intPos0 = mFTPResponse.LastIndexOf(")", mFTPResponse.Length - 1)
                intPos1 = mFTPResponse.LastIndexOf("(", intPos0)
                intPos0 = mFTPResponse.IndexOf(" ", intPos1)
                strReply = mFTPResponse.Substring(intPos1 + 1, intPos0 - intPos1 - 1)

                'main transfer
                MsdO = OtherPortPut(intPort, strFile, intSize)
                FtpPutFile = MsdO

                'get replies
                strReply = GetResponse()
                ' The stream was already assigned before this check, so a failed reply is reported
                ' while the function still returns it.
                If Not strReply.Substring(0, 4) = "226 " Then
                    RaiseEvent ErrorOccured(EC.DownUpLoadFailure, "Transfer failure!")
                End If
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.FTPPutFileFailed, e.ToString)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Same as DirList with an explicit name, but the control reply is read only after the data is
    ''' drained, so it may contain both the 150 and 226 lines.
    ''' </summary>
    Public Function FileDet(ByVal strFN As String) As String
        Dim ts As String, strList As String, intNewDataPort As Integer
        Dim msoList As New MemoryStream
        If mConnected Then
            Try
                If HasLineBreak(strFN) Then
                    Throw New ArgumentException("File name must not contain line breaks.", "strFN")
                End If
                intNewDataPort = cmdPasv2Port()
                ts = "LIST " + strFN + vbCrLf
                RaiseEvent ServerCalled(ts)
                mBytes = System.Text.Encoding.ASCII.GetBytes(ts)
                mNetStream.Write(mBytes, 0, mBytes.Length)
                ' Data is read before the control reply, so at least one Read must return before
                ' the reply is checked.
                msoList = GetInfo(intNewDataPort)
                strList = System.Text.Encoding.ASCII.GetString(msoList.ToArray, 0, msoList.Length)
                'This operation is time consuming and must be done last
                ts = GetResponse()
                ' Only the first four characters are checked, which in this order are those of the
                ' earliest reply collected.
                If Not ts.Substring(0, 4) = "150 " Then
                    RaiseEvent ErrorOccured(EC.ServerDeniedDirList, "Server denied DirListCommand!")
                End If
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.DirListFailed, e.ToString)
            End Try
        End If
        Return strList
    End Function

    ''' <summary>
    ''' Same reading rules as OtherPortGet but raises no Transferring events; used for listings,
    ''' where the length is unknown and BytesWillRec stays 0.
    ''' </summary>
    Private Function GetInfo(ByVal intDataPort As Integer, Optional ByVal BytesWillRec As Long = 0) As MemoryStream
        Dim intTemp As Long
        Dim msdin As New MemoryStream

        If BytesWillRec >= 0 Then
            Try
                ReDim mBytes(mTCPData.ReceiveBufferSize)
                intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                msdin.Write(mBytes, 0, intBytesRec)
                intTemp = intBytesRec
                ' The zero-length mode ends when the data stream has no bytes buffered, not when
                ' the server closes the connection.
                If BytesWillRec = 0 Then
                    While mDataStream.DataAvailable
                        ReDim mBytes(mTCPData.ReceiveBufferSize)
                        intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                        msdin.Write(mBytes, 0, intBytesRec)
                        intTemp = intTemp + intBytesRec
                        Microsoft.VisualBasic.Beep()
                        Application.DoEvents()
                    End While
                Else
                    While intTemp < BytesWillRec And intBytesRec > 0
                        ReDim mBytes(mTCPData.ReceiveBufferSize)
                        intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                        msdin.Write(mBytes, 0, intBytesRec)
                        intTemp = intTemp + intBytesRec
                    End While
                End If

                GetInfo = msdin
            Catch e As Exception
                RaiseEvent ErrorOccured(EC.DownloadFailed, e.ToString)
            Finally
                mTCPData.Close()
            End Try
        Else
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid file length!")
        End If
    End Function

    ''' <summary>
    ''' Success means the exact reply prefix: "257 " for MKD and "250 " for RMD.
    ''' </summary>
    Public Function FolderOp(ByVal cName As String, Optional ByVal bCreate As Boolean = True) As Boolean
        If bCreate Then
            FolderOp = FtpCommand("MKD " + cName).Substring(0, 4) = "257 "
        Else
            FolderOp = FtpCommand("RMD " + cName).Substring(0, 4) = "250 "
        End If
    End Function

    ''' <summary>
    ''' Both RNFR and RNTO are always sent, because And evaluates both sides; True only if RNFR got
    ''' "350 " and RNTO got "250 ".
    ''' </summary>
    Public Function RenameFile(ByVal cOldName As String, ByVal cNewName As String) As Boolean
        RenameFile = FtpCommand("RNFR " + cOldName).Substring(0, 4) = "350 "
        RenameFile = RenameFile And FtpCommand("RNTO " + cNewName).Substring(0, 4) = "250 "
    End Function

    ''' <summary>
    ''' True only when DELE gets a reply starting "250 ".
    ''' </summary>
    Public Function DeleteFile(ByVal cFileName As String) As Boolean
        DeleteFile = FtpCommand("DELE " + cFileName).Substring(0, 4) = "250 "
    End Function
#End Region

    ''' <summary>
    ''' Creates an object with no connection: Connected stays False, so the methods guarded by
    ''' mConnected skip their work.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'No operations
    End Sub

End Class
