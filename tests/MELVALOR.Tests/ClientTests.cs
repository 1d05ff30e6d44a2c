/*
 * Exercises FtpClient's connection life cycle against the test server that FtpServer describes.
 * The tests check event order, the logged dialogue with the password masked, logon and connect
 * failures, keep-alive NOOPs while idle, and the MessageLog queue's reading, rewinding and
 * clearing.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using MELVALOR.Net;
using Xunit;

public class ClientTests
{
    [Fact]
    public void ConnectLogsOnRaisesItsEventsAndMessagesAndCloseSendsQuit()
    {
        FtpClient client = FtpServer.NewClient(FtpServer.Password);
        List<string> events = new List<string>();
        StringBuilder sent = new StringBuilder();
        client.ConnectionOpening += (s, e) => events.Add("Opening");
        client.ConnectionOpened += (s, e) => events.Add("Opened");
        client.ConnectionClosed += (s, e) => events.Add("Closed");
        client.MessageSend += (s, e) => sent.Append(e.Message);
        StringBuilder received = new StringBuilder();
        client.MessageReceive += (s, e) => received.Append(e.Message);

        Assert.True(client.Connect());
        Assert.True(client.Connected);
        client.Close();

        Assert.False(client.Connected);
        Assert.Equal(new[] { "Opening", "Opened", "Closed" }, events);
        // The password is logged as asterisks in MessageSend, while the user name appears as
        // given.
        Assert.Equal("USER " + FtpServer.User + "\r\nPASS ********\r\nQUIT\r\n", sent.ToString());
        // The greeting may take several lines ("220-" then "220 "), followed by 331, 230 and the
        // 221 reply to QUIT, in that order.
        Assert.Matches("^220[ -].*\r\n331 .*\r\n230 .*\r\n221 .*\r\n$", received.ToString());
    }

    [Fact]
    public void AWrongPasswordMakesConnectReturnFalse()
    {
        FtpClient client = FtpServer.NewClient("not-" + FtpServer.Password);
        Assert.False(client.Connect());
        Assert.False(client.Connected);
    }

    [Fact]
    public void APortWhereNothingListensThrowsServerConnectException()
    {
        // Binding to port 0 lets the OS pick a free port, and stopping the listener leaves nothing
        // listening there.
        TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        Assert.Throws<ServerConnectException>(() => FtpServer.NewClient(FtpServer.Password, port).Connect());
    }

    [Fact]
    public void KeepAliveSendsNoopWhileIdleOnlyWhenSet()
    {
        // The same steps run with the flag on and off, so the NOOP is shown to depend on it.
        foreach (bool keepAlive in new[] { true, false })
        {
            FtpClient client = FtpServer.NewClient(FtpServer.Password);
            StringBuilder sent = new StringBuilder();
            // The test thread is sleeping when a keep-alive NOOP goes out, so the handler runs on
            // another thread and appends under a lock.
            client.MessageSend += (s, e) => { lock (sent) sent.Append(e.Message); };
            client.KeepAlive = keepAlive;
            client.KeepAliveInterval = 1;
            Assert.True(client.Connect());
            // A three-second idle span lets at least one NOOP fall due when keep-alive is set.
            Thread.Sleep(3000);
            client.Close();
            Assert.Equal(keepAlive, sent.ToString().Contains("NOOP\r\n"));
        }
    }

    [Fact]
    public void MessageLogKeepsTheDialogueAndRaisesMessageNew()
    {
        using (FtpServer ftp = new FtpServer())
        {
            MessageLog log = ftp.Client.MessageLog;
            ManualResetEvent raised = new ManualResetEvent(false);
            log.MessageNew += (s, e) => raised.Set();
            // Exists sends commands through the client, which adds entries to the log and raises
            // MessageNew within the two-second wait.
            Assert.True(new MELVALOR.IO.DirectoryInfo(ftp.Client, ftp.Dir).Exists);
            Assert.True(raised.WaitOne(2000));

            List<MessageArgs> read = new List<MessageArgs>();
            while (!log.Eof()) read.Add(log.Dequeue());
            Assert.Null(log.Dequeue());
            Assert.Equal(MessageTypes.Receive, read[0].Type);
            Assert.StartsWith("220", read[0].Message);
            Assert.Contains(read, m => m.Type == MessageTypes.Send && m.Message == "USER " + FtpServer.User + "\r\n");

            // MoveFirst rewinds the read position, and the same object comes back, so Dequeue
            // reads entries without removing them.
            log.MoveFirst();
            Assert.Same(read[0], log.Dequeue());
            log.Clear();
            Assert.True(log.Eof());
            Assert.Null(log.Dequeue());
        }
    }
}
