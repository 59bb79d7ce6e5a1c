namespace LorleLor.IO
{
    using System.IO;

    public static class FileSystem
    {
        /// <summary>
        /// Copies the folder with its subfolders into destinationpath, creating it when missing.
        /// </summary>
        public static void CopyDirectory(DirectoryInfo dirsrc, string destinationpath, bool overwrite)
        {
            Directory.CreateDirectory(destinationpath);
            foreach (DirectoryInfo dirtocopy in dirsrc.GetDirectories())
                CopyDirectory(dirtocopy, Path.Combine(destinationpath, dirtocopy.Name), overwrite);
            foreach (FileInfo filetocopy in dirsrc.GetFiles())
                filetocopy.CopyTo(Path.Combine(destinationpath, filetocopy.Name), overwrite);
        }
    }
}
