Imports System.Net
Imports System.IO

Public Class WebFileDownloader

    Public Event AmountDownloadedChanged(ByVal iNewProgress As Long)
    Public Event FileDownloadSizeObtained(ByVal iFileSize As Long)
    Public Event FileDownloadComplete()
    Public Event FileDownloadFailed()
    Public Event DownloadAborted()

    Private mCurrentFile As String = String.Empty

    Public ReadOnly Property CurrentFile() As String
        Get
            Return mCurrentFile
        End Get
    End Property

    Private stopflag As Boolean = False
    Private running As Boolean = False
    Private bufsize As Integer = 2048


    ''' <summary>
    ''' Keeps the text after the last slash. With no slash, -1 plus 1 gives 0 and the whole URL is
    ''' returned.
    ''' </summary>
    Private Function GetFileName(ByVal URL As String) As String
        Try
            Return URL.Substring(URL.LastIndexOf("/") + 1)
        Catch ex As Exception
            Return URL
        End Try
    End Function


    Public Function Abort() As Boolean
        'Set stop flag to true
        stopflag = True
        RaiseEvent DownloadAborted()
        Return True
    End Function


    Public Function IsRunning() As Boolean
        Return running
    End Function


    ''' <summary>
    ''' The caller owns FS: it is written to, and closed here only on an exception, such as the
    ''' abort of the thread by Annulla tutto. Returns True on completion, and False on an
    ''' exception, an unusable length or an abort.
    ''' </summary>
    Public Function DownloadFileWithProgress(ByVal URL As String, _
            ByVal FS As System.IO.FileStream) As Boolean
        Dim ReceivedBytes As Integer
        Dim WRes As WebResponse = Nothing
        Try
            'Set current File
            mCurrentFile = GetFileName(URL)
            ' Buffer for reading the incoming bytes 
            Dim Buffer(bufsize) As Byte
            ' Create a new WebRequest object to the mentioned URL. 
            Dim WR As WebRequest = WebRequest.Create(URL)
            ' The WebResponse will store the response of the WebRequest
            WRes = WR.GetResponse
            ' An unknown length (-1), zero or one byte counts as failure, before running is set or
            ' any byte is read.
            If WRes.ContentLength > 1 Then
                RaiseEvent FileDownloadSizeObtained(WRes.ContentLength)
            Else
                RaiseEvent FileDownloadFailed()
                running = False
                Return False
            End If
            ' StreamLength is to store total bytes received and used to dispay the progress in the Progress Bar
            Dim StreamLength As Long
            ' Get the Stream returned from the response
            Dim ST As Stream = WRes.GetResponseStream
            running = True
            ' Ends when Read returns 0 at end of stream, or after Abort sets stopflag between
            ' reads.
            Do
                ReceivedBytes = ST.Read(Buffer, 0, bufsize)
                ' Write the bytes from the Buffer directly to the FileStream. 
                FS.Write(Buffer, 0, ReceivedBytes)
                ' Add the current bytes downloaded to the total count
                StreamLength = StreamLength + ReceivedBytes
                ' Caps reported progress at ContentLength, so a longer body never reports more
                ' than the announced size.
                If WRes.ContentLength < StreamLength Then
                    RaiseEvent AmountDownloadedChanged(WRes.ContentLength)
                Else
                    RaiseEvent AmountDownloadedChanged(StreamLength)
                End If
            Loop While Not ReceivedBytes = 0 AndAlso stopflag = False

            If stopflag = True Then
                RaiseEvent DownloadAborted()
                'Cleanup
                ST.Close()
                running = False
                ' The next download with this object runs again. An Abort before it starts still
                ' stops it.
                stopflag = False
                Return False
            End If


            'Cleanup
            ST.Close()
            running = False

            RaiseEvent FileDownloadComplete()
            Return True
        Catch ex As Exception
            ' The file is closed, or it would stay busy.
            FS.Close()
            RaiseEvent FileDownloadFailed()
            running = False
            Return False
        Finally
            ' The response is closed on every way out, or its connection would stay busy.
            If WRes IsNot Nothing Then WRes.Close()
        End Try
    End Function




    ''' <summary>
    ''' 1536 gives 1.50KB and 5,242,880 gives 5.00MB, with separators following the current culture.
    ''' </summary>
    Public Shared Function FormatFileSize(ByVal Size As Long) As String
        Try
            Dim KiloByte As Integer = 1024
            Dim MegaByte As Integer = KiloByte * KiloByte

            If Size < KiloByte Then
                Return Size.ToString("D") & " bytes"
            Else
                Select Case Size / KiloByte
                    Case Is < 1000
                        Return (Size / KiloByte).ToString("N") & "KB"
                    Case Is < 1000000
                        Return (Size / MegaByte).ToString("N") & "MB"
                    Case Is < 10000000
                        Return (Size / MegaByte / KiloByte).ToString("N") & "GB"
                    Case Else
                        Return "0"
                End Select
            End If
        Catch ex As Exception
            Return Size.ToString()
        End Try
    End Function


End Class
