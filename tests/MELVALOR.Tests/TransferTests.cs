using System.IO;
using MELVALOR.Net;
using Xunit;
using FtpFile = MELVALOR.IO.FileInfo;

public class TransferTests
{
    [Theory, MemberData(nameof(FtpServer.Modes), MemberType = typeof(FtpServer))]
    public void UploadsFromAPathAStreamAndOpenWrite(ConnectionModes mode)
    {
        using (FtpServer ftp = new FtpServer(mode))
        {
            byte[] data = FtpServer.Data(300000, 1);
            string local = Path.GetTempFileName();
            File.WriteAllBytes(local, data);

            new FtpFile(ftp.Client, ftp.Dir + "path.bin").ReadFrom(local);
            using (MemoryStream source = new MemoryStream(data))
                new FtpFile(ftp.Client, ftp.Dir + "stream.bin").ReadFrom(source);
            using (Stream target = new FtpFile(ftp.Client, ftp.Dir + "write.bin").OpenWrite())
            {
                target.Write(data, 0, 1000);
                target.Write(data, 1000, data.Length - 1000);
            }

            Assert.Equal(data, File.ReadAllBytes(ftp.Local("path.bin")));
            Assert.Equal(data, File.ReadAllBytes(ftp.Local("stream.bin")));
            Assert.Equal(data, File.ReadAllBytes(ftp.Local("write.bin")));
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
            file.WriteTo(copy);
            Assert.Equal(data, File.ReadAllBytes(copy));

            Assert.Equal(5L * data.Length, ftp.Client.ReceiveDataLength);
            File.Delete(copy);
        }
    }
}
