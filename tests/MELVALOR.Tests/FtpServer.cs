using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Text;
using MELVALOR.Net;

/// <summary>
/// The test vsftpd on 127.0.0.1:21 (tests/services.sh) and a folder of its own on it for each
/// test, read and cleaned up through the local file system.
/// </summary>
sealed class FtpServer : IDisposable
{
    public static readonly string User = Environment.GetEnvironmentVariable("NOWBOOK_FTP_USER") ?? "nbtest";
    public static readonly string Password = Environment.GetEnvironmentVariable("NOWBOOK_FTP_PASSWORD") ?? "nbtest-pass";
    public static readonly string Root = Environment.GetEnvironmentVariable("NOWBOOK_FTP_ROOT") ?? "/home/" + User;

    public static IEnumerable<object[]> Modes()
    {
        foreach (ConnectionModes mode in Enum.GetValues(typeof(ConnectionModes))) yield return new object[] { mode };
    }

    public static FtpClient NewClient(string password, int port = 21)
    {
        return new FtpClient(new BasicFtpLogon(User, password), IPAddress.Loopback, port);
    }

    /// <summary>The test's folder on the server, as "/t-…/".</summary>
    public readonly string Dir = "/t-" + Guid.NewGuid().ToString("N") + "/";
    public readonly FtpClient Client;
    public readonly StringBuilder Sent = new StringBuilder();

    public FtpServer(ConnectionModes mode = ConnectionModes.Passive)
    {
        Directory.CreateDirectory(Local(""));
        Process.Start("chown", User + " " + Local("")).WaitForExit();
        Client = NewClient(Password);
        Client.ConnectionMode = mode;
        Client.MessageSend += (s, e) => { lock (Sent) Sent.Append(e.Message); };
        if (!Client.Connect()) throw new InvalidOperationException("no logon to the test vsftpd");
    }

    /// <summary>Where a name inside the test's folder lies on this machine's disk.</summary>
    public string Local(string name)
    {
        return System.IO.Path.Combine(Root, Dir.Trim('/'), name);
    }

    public static byte[] Data(int length, int seed)
    {
        byte[] data = new byte[length];
        new Random(seed).NextBytes(data);
        return data;
    }

    public void Dispose()
    {
        Client.Close();
        Directory.Delete(Local(""), true);
    }
}
