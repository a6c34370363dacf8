// Stand-in for the Shell32 COM interop (Shell.NameSpace(...).Items.Item(...).GetLink, ShellLinkObject):
// only the members 011's CreateShortcut calls. ShellLinkObject.Save writes a shell link file in the
// MS-SHLLINK layout (header, LinkInfo with the local target path, string data).
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Shell32
{
    public class Shell
    {
        /// <summary>
        /// Any value is taken as a folder path, where Shell.NameSpace gives null for a folder it
        /// cannot open.
        /// </summary>
        public Folder NameSpace(object vDir) { return new Folder(Convert.ToString(vDir)); }
    }

    public class Folder
    {
        private readonly string path;
        public Folder(string path) { this.path = path; }
        public FolderItems Items() { return new FolderItems(path); }
    }

    public class FolderItems
    {
        private readonly string path;
        public FolderItems(string path) { this.path = path; }
        /// <summary>
        /// The item's path is built without checking that it exists, where Items().Item gives null
        /// for a missing name.
        /// </summary>
        public FolderItem Item(object index) { return new FolderItem(Path.Combine(path, Convert.ToString(index))); }
    }

    public class FolderItem
    {
        public FolderItem(string path) { this.Path = path; }
        public string Path { get; }
        /// <summary>
        /// Always gives a fresh link object with empty properties. The shell's GetLink reads the
        /// existing shortcut's target, arguments and other settings.
        /// </summary>
        public object GetLink { get { return new ShellLinkObject(Path); } }
    }

    public class ShellLinkObject
    {
        private readonly string linkFile;
        public ShellLinkObject(string linkFile) { this.linkFile = linkFile; }

        public string Path { get; set; } = "";
        public string Arguments { get; set; } = "";
        public string Description { get; set; } = "";
        public string WorkingDirectory { get; set; } = "";

        public void Save(object vWhere = null)
        {
            string target = vWhere == null ? linkFile : Convert.ToString(vWhere);
            File.WriteAllBytes(target, Build());
        }

        private byte[] Build()
        {
            const int HasLinkInfo = 0x2, HasName = 0x4, HasRelativePath = 0x8, HasWorkingDir = 0x10, HasArguments = 0x20, IsUnicode = 0x80;
            int flags = HasLinkInfo | HasRelativePath | IsUnicode;
            if (Description.Length > 0) flags |= HasName;
            if (WorkingDirectory.Length > 0) flags |= HasWorkingDir;
            if (Arguments.Length > 0) flags |= HasArguments;

            var ms = new MemoryStream();
            var w = new BinaryWriter(ms);
            // ShellLinkHeader
            w.Write(0x4C);
            w.Write(new Guid("00021401-0000-0000-C000-000000000046").ToByteArray());
            w.Write(flags);
            w.Write(File.Exists(Path) ? 0x20 : 0x10);   // FILE_ATTRIBUTE_ARCHIVE / _DIRECTORY
            w.Write(0L); w.Write(0L); w.Write(0L);     // creation, access, write times
            w.Write(0);                                 // file size
            w.Write(0);                                 // icon index
            w.Write(1);                                 // SW_SHOWNORMAL
            w.Write((short)0);                          // hot key
            w.Write((short)0); w.Write(0); w.Write(0);  // reserved

            // LinkInfo: VolumeID (fixed drive, empty label) and the local base path
            byte[] basePath = Encoding.Default.GetBytes(Path + "\0");
            byte[] volumeId = new byte[0x11];
            BitConverter.GetBytes(0x11).CopyTo(volumeId, 0);
            BitConverter.GetBytes(3).CopyTo(volumeId, 4);      // DRIVE_FIXED
            BitConverter.GetBytes(0x10).CopyTo(volumeId, 12);  // label offset
            int headerSize = 0x1C;
            int volumeOffset = headerSize, baseOffset = volumeOffset + volumeId.Length, suffixOffset = baseOffset + basePath.Length;
            int linkInfoSize = suffixOffset + 1;
            w.Write(linkInfoSize); w.Write(headerSize); w.Write(1);
            w.Write(volumeOffset); w.Write(baseOffset); w.Write(0); w.Write(suffixOffset);
            w.Write(volumeId); w.Write(basePath); w.Write((byte)0);

            // StringData, in the order the format fixes
            foreach (var s in new[] { Description, Path, WorkingDirectory, Arguments })
            {
                if (s.Length == 0) continue;
                w.Write((short)s.Length);
                w.Write(Encoding.Unicode.GetBytes(s));
            }
            w.Write(0);   // terminal block
            return ms.ToArray();
        }
    }
}
