// Stand-in for the ZipStorer single-file zip library that 006 Project.Backup uses (not in the
// repo nor on the package registry): the members Project calls, writing a real .zip through
// System.IO.Compression.
using System;
using System.IO;
using System.IO.Compression;

public class ZipStorer
{
    public enum Compression : ushort { Store = 0, Deflate = 8 }

    ZipArchive m_archive;

    public static ZipStorer Create(string filename, string comment)
    {
        ZipStorer zip = new ZipStorer();
        // A backup made again within the same second (same name) replaces the earlier one.
        zip.m_archive = new ZipArchive(File.Create(filename), ZipArchiveMode.Create);
        return zip;
    }

    public void AddFile(Compression method, string pathname, string filenameInZip, string comment)
    {
        m_archive.CreateEntryFromFile(pathname, filenameInZip.Replace('\\', '/'),
            method == Compression.Store ? CompressionLevel.NoCompression : CompressionLevel.Optimal);
    }

    public void Close()
    {
        m_archive.Dispose();
    }
}
