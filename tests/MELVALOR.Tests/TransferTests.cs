/*
 * Checks uploads and downloads byte for byte in every connection mode, along with the client's
 * sent and received byte counters. A separate test runs a Python FTP script that answers 125
 * instead of 150 for data transfers, and repeats listing, download and upload against it.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using MELVALOR.Net;
using MELVALOR.Net.Command;
using Xunit;
using FtpDirectory = MELVALOR.IO.DirectoryInfo;
using FtpFile = MELVALOR.IO.FileInfo;

public class TransferTests
{
    [Theory, MemberData(nameof(FtpServer.Modes), MemberType = typeof(FtpServer))]
    public void UploadsFromAPathAStreamAndOpenWrite(ConnectionModes mode)
    {
        using (FtpServer ftp = new FtpServer(mode))
        {
            // Random data from a fixed seed gives content that repeats from run to run and is not
            // all one value.
            byte[] data = FtpServer.Data(300000, 1);
            string local = Path.GetTempFileName();
            File.WriteAllBytes(local, data);

            new FtpFile(ftp.Client, ftp.Dir + "path.bin").ReadFrom(local);
            using (MemoryStream source = new MemoryStream(data))
                new FtpFile(ftp.Client, ftp.Dir + "stream.bin").ReadFrom(source);
            // The uploaded file is checked only after the stream is disposed, after two writes of
            // 1000 bytes and the remainder.
            using (Stream target = new FtpFile(ftp.Client, ftp.Dir + "write.bin").OpenWrite())
            {
                target.Write(data, 0, 1000);
                target.Write(data, 1000, data.Length - 1000);
            }

            Assert.Equal(data, File.ReadAllBytes(ftp.Local("path.bin")));
            Assert.Equal(data, File.ReadAllBytes(ftp.Local("stream.bin")));
            Assert.Equal(data, File.ReadAllBytes(ftp.Local("write.bin")));
            // Three uploads of 300000 bytes each make 900000 sent.
            Assert.Equal(3L * data.Length, ftp.Client.SendDataLength);
            File.Delete(local);
        }
    }

    [Theory, MemberData(nameof(FtpServer.Modes), MemberType = typeof(FtpServer))]
    public void DownloadsWithCopyToOpenReadAndWriteTo(ConnectionModes mode)
    {
        using (FtpServer ftp = new FtpServer(mode))
        {
            byte[] data = FtpServer.Data(250000, 2);
            File.WriteAllBytes(ftp.Local("d.bin"), data);
            FtpFile file = new FtpFile(ftp.Client, ftp.Dir + "d.bin");
            string copy = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

            file.CopyTo(copy);
            Assert.Equal(data, File.ReadAllBytes(copy));
            // CopyTo without overwrite throws IOException if the target exists; with true, it
            // replaces the longer 300000-byte file, and equality shows the old tail is gone.
            Assert.Throws<IOException>(() => file.CopyTo(copy));
            File.WriteAllBytes(copy, new byte[300000]);
            file.CopyTo(copy, true);
            Assert.Equal(data, File.ReadAllBytes(copy));

            MemoryStream read = new MemoryStream();
            using (Stream source = file.OpenRead()) source.CopyTo(read);
            Assert.Equal(data, read.ToArray());

            MemoryStream written = new MemoryStream();
            file.WriteTo(written);
            Assert.Equal(data, written.ToArray());
            File.Delete(copy);
            // WriteTo(path) creates a missing file and overwrites an existing longer one with no
            // overwrite flag.
            file.WriteTo(copy);
            Assert.Equal(data, File.ReadAllBytes(copy));
            File.WriteAllBytes(copy, new byte[300000]);
            file.WriteTo(copy);
            Assert.Equal(data, File.ReadAllBytes(copy));

            // Six downloads of 250000 bytes (two CopyTo, one OpenRead, three WriteTo) make 1500000
            // received.
            Assert.Equal(6L * data.Length, ftp.Client.ReceiveDataLength);
            File.Delete(copy);
        }
    }

    /// <summary>A server that answers 125, not 150, when the data connection is open: ftpd125.py.</summary>
    [Fact]
    public void AServerThatAnswers125ListsDownloadsAndUploads()
    {
        // The script serves a temporary folder on a port found free by the same bind-to-0 step as
        // above.
        string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(dir);
        TcpListener free = new TcpListener(IPAddress.Loopback, 0);
        free.Start();
        int port = ((IPEndPoint)free.LocalEndpoint).Port;
        free.Stop();
        // The script gets the port, folder, user and password as arguments, and its stderr is
        // discarded.
        Process server = Process.Start(new ProcessStartInfo("/bin/sh", "-c \"exec /usr/bin/python3 " + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ftpd125.py") + " " + port + " " + dir
            + " " + FtpServer.User + " " + FtpServer.Password + " 2>/dev/null\"") { UseShellExecute = false });
        try
        {
            FtpClient client = FtpServer.NewClient(FtpServer.Password, port);
            StringBuilder received = new StringBuilder();
            client.MessageReceive += (s, e) => { lock (received) received.Append(e.Message); };
            // Retries for up to about ten seconds, 100 tries 100 ms apart, while the script starts
            // listening.
            for (int i = 0; i < 100 && !Connects(client); i++) Thread.Sleep(100);
            File.WriteAllText(Path.Combine(dir, "a.txt"), "hello");
            byte[] data = FtpServer.Data(100000, 3);

            new FtpFile(client, "/up.bin").ReadFrom(new MemoryStream(data));
            MemoryStream read = new MemoryStream();
            new FtpFile(client, "/a.txt").WriteTo(read);
            string[] listed = new FtpDirectory(client, "/").GetFiles().Select(f => f.Name).OrderBy(n => n).ToArray();
            // The NLST loader is queued on the client directly, and its Data and CommandError are
            // read after Close.
            NLSTLoader names = new NLSTLoader(client.GetConnectionCommand(), client.NLSTCommandOption, false, "/", new ListCache());
            client.AddCommand(names);
            client.Close();

            Assert.Equal(data, File.ReadAllBytes(Path.Combine(dir, "up.bin")));
            Assert.Equal("hello", Encoding.ASCII.GetString(read.ToArray()));
            Assert.Equal(new[] { "a.txt", "up.bin" }, listed);
            Assert.False(names.CommandError);
            Assert.Contains("a.txt", names.Data);
            // The upload, the download, the file listing and the NLST each expect one 125 reply,
            // so four in all.
            Assert.Equal(4, received.ToString().Split('\n').Count(line => line.StartsWith("125 ")));
        }
        finally
        {
            server.Kill();
            Directory.Delete(dir, true);
        }
    }

    /// <summary>
    /// Turns ServerConnectException into false so the retry loop can keep going while the server is
    /// not yet listening.
    /// </summary>
    static bool Connects(FtpClient client)
    {
        try { return client.Connect(); }
        catch (ServerConnectException) { return false; }
    }
}
