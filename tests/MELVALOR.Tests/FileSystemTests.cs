/*
 * Tests the FTP-side DirectoryInfo and FileInfo, aliased here as FtpDirectory and FtpFile, against
 * the live server, with each test in its own FtpServer folder. Files are set up or checked through
 * the local disk path that ftp.Local gives. The tests cover listing under every list type and
 * connection mode, the list cache and its sharing, status properties, path names, create, delete,
 * rename and permission changes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using MELVALOR.IO;
using MELVALOR.Net;
using Xunit;
using FtpDirectory = MELVALOR.IO.DirectoryInfo;
using FtpFile = MELVALOR.IO.FileInfo;

public class FileSystemTests
{
    /// <summary>
    /// Yields the cross product of every ListType with every connection mode, so the theory runs
    /// once per pair.
    /// </summary>
    public static IEnumerable<object[]> ListTypesAndModes()
    {
        foreach (ListType type in Enum.GetValues(typeof(ListType)))
            foreach (object[] mode in FtpServer.Modes()) yield return new object[] { type, mode[0] };
    }

    [Theory, MemberData(nameof(ListTypesAndModes))]
    public void ListsFilesAndDirectories(ListType type, ConnectionModes mode)
    {
        using (FtpServer ftp = new FtpServer(mode))
        {
            ftp.Client.ListType = type;
            // The space in "sub dir" checks that listing parsing keeps names with spaces intact.
            Directory.CreateDirectory(ftp.Local("sub dir"));
            Directory.CreateDirectory(ftp.Local("sub dir/inner"));
            File.WriteAllText(ftp.Local("a.txt"), "a");
            File.WriteAllText(ftp.Local("sub dir/b.txt"), "b");
            FtpDirectory dir = new FtpDirectory(ftp.Client, ftp.Dir);

            Assert.Equal(new[] { "a.txt" }, dir.GetFiles().Select(f => f.Name));
            FtpDirectory sub = dir.GetDirectories().Single();
            // A directory's FullName ends with "/", and the same shape is expected from Dir,
            // Parent and DirectoryName below.
            Assert.Equal(ftp.Dir + "sub dir/", sub.FullName);
            Assert.Equal(new[] { "b.txt" }, sub.GetFiles().Select(f => f.Name));
            Assert.Equal(new[] { "inner" }, sub.GetDirectories().Select(d => d.Name));
            // The error appears only when GetFiles runs; constructing the object for a missing
            // path does not throw.
            Assert.Throws<DirectoryNotFoundException>(() => new FtpDirectory(ftp.Client, ftp.Dir + "missing").GetFiles());
        }
    }

    [Fact]
    public void TheListCacheIsKeptUntilRefreshedAndCanBeShared()
    {
        using (FtpServer ftp = new FtpServer())
        using (FtpServer other = new FtpServer())
        {
            File.WriteAllText(ftp.Local("a.txt"), "a");
            Assert.Single(new FtpDirectory(ftp.Client, ftp.Dir).GetFiles());
            File.WriteAllText(ftp.Local("b.txt"), "b");
            // Still one file, because the second call is answered from the cached listing and
            // b.txt is not seen yet.
            Assert.Single(new FtpDirectory(ftp.Client, ftp.Dir).GetFiles());

            // The other client now reads from ftp's cache, so listing ftp.Dir through it sends
            // nothing, as the empty Sent shows.
            other.Client.ListCacheSharing(ftp.Client);
            // Setting Length to 0 empties the log under the same lock the MessageSend handler
            // uses.
            lock (other.Sent) other.Sent.Length = 0;
            Assert.Single(new FtpDirectory(other.Client, ftp.Dir).GetFiles());
            Assert.Equal("", other.Sent.ToString());

            // Refreshing drops the cached listing, so the next GetFiles sees both files.
            ftp.Client.ListCacheRefresh();
            Assert.Equal(2, new FtpDirectory(ftp.Client, ftp.Dir).GetFiles().Length);
        }
    }

    [Fact]
    public void ReadsTheStatusAndNamesOfFilesAndDirectories()
    {
        using (FtpServer ftp = new FtpServer())
        {
            new FtpDirectory(ftp.Client, ftp.Dir).CreateSubdirectory("sub");
            // ReadFrom uploads the stream's 1234 zero bytes as the file's content.
            new FtpFile(ftp.Client, ftp.Dir + "sub/s.txt").ReadFrom(new MemoryStream(new byte[1234]));
            FtpFile file = new FtpFile(ftp.Client, ftp.Dir + "sub/s.txt");
            FtpDirectory sub = new FtpDirectory(ftp.Client, ftp.Dir + "sub");

            Assert.True(file.Exists);
            Assert.Equal(1234L, file.Length);
            // Times are compared in UTC, within a window from two minutes before to one minute
            // after now.
            Assert.InRange(file.CreationTime, DateTime.UtcNow.AddMinutes(-2), DateTime.UtcNow.AddMinutes(1));
            // The test expects the server's default modes for new entries: 644 for files and 755
            // for directories.
            Assert.Equal("644", file.Permission.PermissionCode);
            Assert.Equal("s.txt", file.Name);
            Assert.Equal(".txt", file.Extension);
            Assert.Equal(ftp.Dir + "sub/", file.DirectoryName);
            Assert.Equal(ftp.Dir + "sub/", file.Directory.FullName);

            Assert.True(sub.Exists);
            Assert.Equal("755", sub.Permission.PermissionCode);
            Assert.InRange(sub.CreationTime, DateTime.UtcNow.AddMinutes(-2), DateTime.UtcNow.AddMinutes(1));
            Assert.Equal("sub", sub.Name);
            Assert.Equal(ftp.Dir, sub.Parent.FullName);
            Assert.Equal("/", sub.Root.FullName);
            // The parent of a top-level directory is the root "/".
            Assert.Equal("/", new FtpDirectory(ftp.Client, "/top").Parent.FullName);

            FtpFile missing = new FtpFile(ftp.Client, ftp.Dir + "sub/none.txt");
            Assert.False(missing.Exists);
            // Exists answers false for a missing file, but Length throws FileNotFoundException.
            Assert.Throws<FileNotFoundException>(() => missing.Length);
            Assert.False(new FtpDirectory(ftp.Client, ftp.Dir + "none").Exists);
        }
    }

    [Fact]
    public void AFailedParentListingThrowsInsteadOfGivingNoStatus()
    {
        using (FtpServer ftp = new FtpServer())
        {
            Directory.CreateDirectory(ftp.Local("sub"));
            // This listener holds the port, so the client's only active data port, a PortEntry
            // range of one, cannot be opened.
            TcpListener taken = new TcpListener(IPAddress.Loopback, 0);
            taken.Start();
            int port = ((IPEndPoint)taken.LocalEndpoint).Port;
            FtpClient client = new FtpClient(new BasicFtpLogon(FtpServer.User, FtpServer.Password), IPAddress.Loopback, 21, new PortEntry(port, port));
            client.ConnectionMode = ConnectionModes.Active;
            Assert.True(client.Connect());

            // CreationTime needs a listing of the parent, and the failed data connection is
            // expected to surface as ActivePortOpenException rather than a default time.
            Assert.Throws<ActivePortOpenException>(() => new FtpDirectory(client, ftp.Dir + "sub").CreationTime);
            client.Close();
            taken.Stop();
        }
    }

    [Fact]
    public void ARecursiveNlstWithoutOptionsStillAsksForRecursion()
    {
        using (FtpServer ftp = new FtpServer())
        {
            ftp.Client.ListType = ListType.NLSTExtend;
            // Even with an empty option string, NLSTExtend is expected to send "-R" so the listing
            // is recursive.
            ftp.Client.NLSTCommandOption = "";
            new FtpDirectory(ftp.Client, ftp.Dir).GetFiles();
            Assert.Contains("NLST -R " + ftp.Dir + "\r\n", ftp.Sent.ToString());
        }
    }

    [Fact]
    public void CreatesDirectoriesAndTheMissingParentsOfASubdirectory()
    {
        using (FtpServer ftp = new FtpServer())
        {
            new FtpDirectory(ftp.Client, ftp.Dir + "new").Create();
            Assert.True(Directory.Exists(ftp.Local("new")));
            // Creating a directory that already exists throws IOException.
            Assert.Throws<IOException>(() => new FtpDirectory(ftp.Client, ftp.Dir + "new").Create());

            // A multi-level name creates the missing a and a/b as well, and the result's FullName
            // ends with "/".
            FtpDirectory deep = new FtpDirectory(ftp.Client, ftp.Dir).CreateSubdirectory("a/b/c");
            Assert.Equal(ftp.Dir + "a/b/c/", deep.FullName);
            Assert.True(Directory.Exists(ftp.Local("a/b/c")));
        }
    }

    [Fact]
    public void DeletesFilesEmptyDirectoriesAndTrees()
    {
        using (FtpServer ftp = new FtpServer())
        {
            FtpDirectory dir = new FtpDirectory(ftp.Client, ftp.Dir);
            FtpDirectory tree = dir.CreateSubdirectory("tree/branch");
            new FtpFile(ftp.Client, ftp.Dir + "tree/branch/leaf.txt").ReadFrom(new MemoryStream(new byte[3]));
            new FtpFile(ftp.Client, ftp.Dir + "tree/top.txt").ReadFrom(new MemoryStream(new byte[3]));
            FtpDirectory empty = dir.CreateSubdirectory("empty");

            FtpFile top = new FtpFile(ftp.Client, ftp.Dir + "tree/top.txt");
            top.Delete();
            Assert.False(File.Exists(ftp.Local("tree/top.txt")));
            // The same FileInfo object reports a second delete as FileNotFoundException.
            Assert.Throws<FileNotFoundException>(() => top.Delete());

            empty.Delete(false);
            Assert.False(Directory.Exists(ftp.Local("empty")));
            // Delete(false) refuses a directory with contents by throwing IOException;
            // Delete(true) removes the whole tree.
            Assert.Throws<IOException>(() => new FtpDirectory(ftp.Client, ftp.Dir + "tree").Delete(false));
            new FtpDirectory(ftp.Client, ftp.Dir + "tree").Delete(true);
            Assert.False(Directory.Exists(ftp.Local("tree")));
        }
    }

    [Fact]
    public void RenamesFilesAndDirectories()
    {
        using (FtpServer ftp = new FtpServer())
        {
            File.WriteAllText(ftp.Local("old.txt"), "x");
            FtpFile file = new FtpFile(ftp.Client, ftp.Dir + "old.txt");
            // ReName takes only the new name, keeps the directory and updates FullName on the same
            // object.
            file.ReName("new.txt");
            Assert.Equal(ftp.Dir + "new.txt", file.FullName);
            Assert.Equal("x", File.ReadAllText(ftp.Local("new.txt")));
            Assert.False(File.Exists(ftp.Local("old.txt")));

            FtpDirectory dir = new FtpDirectory(ftp.Client, ftp.Dir).CreateSubdirectory("before");
            dir.ReName("after");
            Assert.Equal(ftp.Dir + "after/", dir.FullName);
            Assert.True(Directory.Exists(ftp.Local("after")));
            Assert.False(Directory.Exists(ftp.Local("before")));
        }
    }

    [Fact]
    public void SettingThePermissionSendsSiteChmodAndReadsBack()
    {
        using (FtpServer ftp = new FtpServer())
        {
            FtpFile file = new FtpFile(ftp.Client, ftp.Dir + "p.txt");
            file.ReadFrom(new MemoryStream(new byte[1]));
            // Owner rwx is 7, group read is 4 and others none is 0, so the code is "740".
            file.Permission = new Permission(PermissionFlag.Readable | PermissionFlag.Writable | PermissionFlag.Executable,
                PermissionFlag.Readable, PermissionFlag.none);

            Assert.Contains("SITE CHMOD 740 " + ftp.Dir + "p.txt\r\n", ftp.Sent.ToString());
            Assert.Equal("740", file.Permission.PermissionCode);
            // A fresh listing reads the new mode back from the server, not from the object that
            // was set.
            Assert.Equal("740", new FtpDirectory(ftp.Client, ftp.Dir).GetFiles().Single().Permission.PermissionCode);
        }
    }
}
