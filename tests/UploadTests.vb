Imports System.IO
Imports System.Text

Public Class UploadTests

    Private Shared Function FileOf(ByVal size As Integer) As Byte()
        ' Bytes follow (i*7+3) Mod 251, e.g. 3, 10, 17, and i=36 gives 255 Mod 251 = 4, so a page
        ' sent out of place changes the content.
        Return Enumerable.Range(0, size).Select(Function(i) CByte((i * 7 + 3) Mod 251)).ToArray()
    End Function

    ' FileStream is what the upload takes; the test's file holds the given bytes.
    Private Shared Function Upload(ByVal data As Byte(), ByVal peer As UdpPeer, ByRef rBuff As Byte()) As Integer
        ' The Finally deletes the temp file after Using has closed the stream, even if the upload
        ' throws.
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllBytes(path, data)
        Try
            Using f As New FileStream(path, FileMode.Open)
                Return CommSocket.GetInstance().CommunicateWithDeviceUDPForFwFunction("127.0.0.1", peer.Port, f, rBuff)
            End Using
        Finally
            File.Delete(path)
        End Try
    End Function

    <Fact>
    Public Sub UploadSendsTheFileInNumberedPagesAndEndsAt85()
        ' 1050 ends in a 50-byte page, 1000 ends in a page with no data (11 pages, last length 2),
        ' and 40 fits in one page.
        For Each size As Integer In {1050, 250, 1000, 40}
            Dim data As Byte() = FileOf(size)
            Using peer As New UdpPeer(Function(r) UdpPeer.Ascii("OK" & vbCrLf))
                Dim rBuff As Byte() = Nothing
                Assert.Equal(4, Upload(data, peer, rBuff))

                Dim pages As List(Of Byte()) = peer.Requests
                Assert.Equal(size \ 100 + 1, pages.Count)
                Dim sent As New List(Of Byte)
                For n As Integer = 1 To pages.Count
                    Dim page As Byte() = pages(n - 1)
                    ' Each page has a 4-byte header, a big-endian page number from 1 and then a
                    ' length counting data plus the trailing AA; e.g. for 1050 the last page holds
                    ' 50 data bytes, length 52, 56 bytes in all.
                    Dim length As Integer = page(2) * 256 + page(3)
                    Assert.Equal(n, page(0) * 256 + page(1))
                    Assert.Equal(If(n < pages.Count, 102, size Mod 100 + 2), length)
                    Assert.Equal(length + 4, page.Length)
                    Assert.Equal("AA", Encoding.ASCII.GetString(page, page.Length - 2, 2))
                    sent.AddRange(page.Skip(4).Take(length - 2))
                Next
                Assert.Equal(data, sent.ToArray())
                Assert.Equal(85, Global.P3KWizard.My.MyProject.Forms.Main.ProgressBar2.Value)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub UploadStopsWhenAPageIsNotAcknowledged()
        Dim rBuff As Byte() = Nothing
        Using peer As New UdpPeer(Function(r) UdpPeer.Ascii("ERR" & vbCrLf))
            ' An ERR answer makes the upload return -1 after the first page; no answer at all
            ' gives -3.
            Assert.Equal(-1, Upload(FileOf(250), peer, rBuff))
            Assert.Equal(1, peer.Requests.Count)
        End Using
        Using peer As New UdpPeer(Function(r) Nothing)
            Assert.Equal(-3, Upload(FileOf(250), peer, rBuff))
        End Using
    End Sub

    <Fact>
    Public Sub UsbUpgradePacketsCarryTheFileIn54ByteSlices()
        Dim form As New frmMain
        For Each size As Integer In {120, 108}
            Dim path As String = IO.Path.GetTempFileName()
            File.WriteAllBytes(path, FileOf(size))
            Dim packets()() As Byte
            Using f As New FileStream(path, FileMode.Open)
                packets = form.CreatePacketForUpgrade(f)
            End Using
            File.Delete(path)

            ' Each packet adds 6 bytes to its slice, 4 of header and 2 of AA: 120 leaves a 12-byte
            ' slice, last 18; 108 leaves an empty third packet of 6 bytes.
            Dim last As Integer = size Mod 54 + 6
            Assert.Equal({60, 60, last}, packets.Select(Function(p) p.Length))
            Assert.Equal({1, 2, 3}, packets.Select(Function(p) p(0) * 256 + p(1)))
            Assert.Equal({56, 56, last - 4}, packets.Select(Function(p) p(2) * 256 + p(3)))
            Assert.All(packets, Sub(p) Assert.Equal("AA", Encoding.ASCII.GetString(p, p.Length - 2, 2)))
            ' Joining the payloads in order must rebuild the file.
            Assert.Equal(FileOf(size), packets.SelectMany(Function(p) p.Skip(4).Take(p.Length - 6)).ToArray())
        Next
        form.Dispose()
    End Sub

End Class
