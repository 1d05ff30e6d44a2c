/*
 * Unit tests that need no server. They cover parsing ls-style listing lines into ListData,
 * assembling multi-line replies in ResponseCode, storing recursive listings per path in ListCache,
 * and cycling through a PortEntry range.
 */
using System;
using System.Globalization;
using MELVALOR.IO;
using MELVALOR.Net;
using MELVALOR.Net.Command;
using Xunit;

public class RuleTests
{
    [Fact]
    public void ListingLinesGiveDirectoriesFilesAndLinksWithoutDotEntries()
    {
        // Listing stamps with a time carry no year: yesterday is read as the current year, while a
        // date two months ahead is read as the year before.
        DateTime yesterday = DateTime.Now.AddDays(-1);
        DateTime future = DateTime.Now.AddMonths(2);
        // The "total" line, "." and ".." are skipped, so five entries yield three; the link line
        // ends with a bare "\n" to show that ending is accepted too.
        string listing = "total 12\r\n"
            + "drwxr-x--x    2 1000     100          4096 " + Stamp(yesterday) + " sub dir\r\n"
            + "-rw-r--r--    1 1000     100           123 Jan  2  2020 /srv/file.txt\r\n"
            + "lrwxrwxrwx    1 0        0               7 " + Stamp(future) + " link -> target\n"
            + "drwxr-xr-x    3 0        0            4096 Jan  2  2020 .\r\n"
            + "drwxr-xr-x    3 0        0            4096 Jan  2  2020 ..\r\n";

        ListData[] data = ((IListDataLoader)new ListDataLoader()).GetDatas(listing);

        Assert.Equal(3, data.Length);
        Assert.Equal("sub dir", data[0].Name);
        Assert.True(data[0].IsDirectory);
        // drwxr-x--x gives owner rwx 7, group r-x 5 and others --x 1, so "751".
        Assert.Equal("751", data[0].Permission.PermissionCode);
        // Listing times have minutes only, so seconds are zero.
        Assert.Equal(new DateTime(yesterday.Year, yesterday.Month, yesterday.Day, yesterday.Hour, yesterday.Minute, 0), data[0].Date);
        // Only the last path segment of "/srv/file.txt" is kept, and for a link only the part
        // before " -> ".
        Assert.Equal("file.txt", data[1].Name);
        Assert.False(data[1].IsDirectory);
        Assert.Equal(123L, data[1].Length);
        Assert.Equal("1000", data[1].OwnerUser);
        Assert.Equal("100", data[1].OwnerGroup);
        Assert.Equal(new DateTime(2020, 1, 2), data[1].Date);
        Assert.Equal("link", data[2].Name);
        Assert.Equal(future.Year - 1, data[2].Date.Year);
    }

    static string Stamp(DateTime date)
    {
        return date.ToString("MMM dd HH:mm", CultureInfo.InvariantCulture);
    }

    [Fact]
    public void AMultiLineReplyCountsOnlyOnceItsLastLineArrives()
    {
        ResponseCode response = new ResponseCode();
        // Each call consumes one complete line and returns the rest; after the first line of a
        // "230-" reply nothing is counted yet.
        string rest = response.ResponseCheck("230-Welcome\r\n230-More\r\n230 Logged in.\r\n150 par", "\r\n");
        Assert.Equal(0, response.Count);
        Assert.False(response.InCodeNumber((ResponseNumbers)230));
        // The second and third calls consume "230-More" and "230 Logged in."; the final line with
        // a space after the code completes the reply, and "150 par" stays because it has no line
        // end.
        rest = response.ResponseCheck(response.ResponseCheck(rest, "\r\n"), "\r\n");

        Assert.Equal("150 par", rest);
        Assert.Equal(1, response.Count);
        Assert.True(response.InCodeNumber((ResponseNumbers)230));
        Assert.Equal((ResponseNumbers)230, response.LastCodeNumber);
        // GetMessage strips the code prefixes, while MessageText keeps the raw lines.
        Assert.Equal("Welcome\r\nMore\r\nLogged in.\r\n", response.GetMessage(230));
        Assert.Equal("230-Welcome\r\n230-More\r\n230 Logged in.\r\n", response.MessageText);

        // Inner lines without a code, blank or short ones too, are kept whole.
        response = new ResponseCode();
        rest = "220-Welcome\r\n to the server\r\n\r\nab\r\n220 Ready\r\n";
        while (rest.Length > 0) rest = response.ResponseCheck(rest, "\r\n");
        Assert.Equal("Welcome\r\n to the server\r\n\r\nab\r\nReady\r\n", response.GetMessage(220));
    }

    [Fact]
    public void ARecursiveListingIsCachedAsOneBlockAPath()
    {
        ListCache cache = new ListCache();
        // A recursive listing is split at blank lines into blocks headed "path:". "./top/sub" is
        // resolved against the base "/top", and "/top//other" is stored as "/top/other".
        cache.SaveDatas("-rw-r--r-- top\r\n\r\n./top/sub:\r\n-rw-r--r-- inner\r\n\r\n/top//other:\r\n", "/top");

        Assert.Equal("-rw-r--r-- top\r\n", cache.GetData("/top/"));
        Assert.Equal("-rw-r--r-- inner\r\n", cache.GetData("/top/sub"));
        // A header with an empty block is cached as "", unlike an unknown path, which gives null;
        // a trailing "/" on the lookup does not matter.
        Assert.Equal("", cache.GetData("/top/other/"));
        Assert.Null(cache.GetData("/elsewhere"));

        cache.Clear("/top/sub");
        Assert.Null(cache.GetData("/top/sub/"));
        // A validity interval of 0 makes cached entries count as expired, so the lookup gives
        // null.
        cache.ListValidityInterval = 0;
        Assert.Null(cache.GetData("/top"));
    }

    [Fact]
    public void PortEntryWrapsAroundToItsStart()
    {
        // The range is inclusive, so 5000 to 5002 gives three ports and the fourth call wraps back
        // to 5000.
        PortEntry ports = new PortEntry(5000, 5002);
        Assert.Equal(new[] { 5000, 5001, 5002, 5000 },
            new[] { ports.GetPortNumber(), ports.GetPortNumber(), ports.GetPortNumber(), ports.GetPortNumber() });
        // A start above the end throws exactly Exception, since Assert.Throws does not accept
        // subclasses.
        Assert.Throws<Exception>(() => new PortEntry(5001, 5000));
    }
}
